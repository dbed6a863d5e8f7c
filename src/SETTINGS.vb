Option Strict On
Imports System.Xml

''' <summary>
''' Settings live in AppData\COPERT\settings.xml as attributes of one element per option under the
''' SETTINGS root. Values are stored as base64 of their UTF-8 bytes.
''' </summary>
Friend NotInheritable Class SETTINGS
    ''' <summary>
    ''' The COPERT folder must already exist; otherwise creating the file throws and write returns
    ''' False.
    ''' </summary>
    Private Shared xml_path As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\COPERT\settings.xml"

    ''' <summary>
    ''' Write option to setting file
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="key">The kay of setting to write</param>
    ''' <param name="value">The translated value string of setting to write</param>
    ''' <returns></returns>
    ''' <remarks>Function writes each value of an option under a specific attribute value</remarks>
    Private Shared Function write(ByVal setting_option As SETTINGS_OPTIONS, ByVal key As String,
                                  ByVal value As String) As Boolean
        Dim xml_write_setting As New XmlWriterSettings()
        Dim writer As XmlWriter
        Dim settings_doc As New XmlDocument
        Dim setting_node As XmlElement
        Dim setting_name As String = get_setting_name(setting_option)

        Try

            xml_write_setting.Indent = True

            ' An empty file is rewritten first because loading it would throw.
            If Not My.Computer.FileSystem.FileExists(xml_path) OrElse System.IO.File.ReadAllText(xml_path).Length = 0 Then
                writer = XmlWriter.Create(xml_path, xml_write_setting)
                writer.WriteStartDocument()
                writer.WriteStartElement("SETTINGS")
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Close()
            End If

            settings_doc = New XmlDocument
            settings_doc.Load(xml_path)

            setting_node = CType(settings_doc.SelectSingleNode("SETTINGS" + "/" + setting_name), XmlElement)
            If setting_node Is Nothing Then
                setting_node =
                    CType(settings_doc.SelectSingleNode("SETTINGS").AppendChild(settings_doc.CreateElement(setting_name)), XmlElement)
            End If

            'values of setting (database , polutant etc) cant be saved as they are (special symbol characters)
            'so we encode them first to utf8 and then to base64
            Dim encoding_bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(value)
            ' E.g. "ab" is bytes 61 62 and is stored as "YWI=".
            setting_node.SetAttribute(key, Convert.ToBase64String(encoding_bytes))

            settings_doc.Save(xml_path)

            Return True
        Catch ex As Exception
            LOG(ex, "XML write settings error")
            Return False
        Finally
            settings_doc = Nothing
        End Try
    End Function

    ''' <summary>
    '''Write new value for String setting
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="value">The new string value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function write(ByVal setting_option As SETTINGS_OPTIONS, ByVal value As String) As Boolean
        Return write(setting_option, "VALUE", value)

    End Function

    ''' <summary>
    '''Write new value for Integer setting
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="value">The new integer value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function write(ByVal setting_option As SETTINGS_OPTIONS, ByVal value As Integer) As Boolean
        Return write(setting_option, "VALUE", CStr(value))

    End Function

    ''' <summary>
    '''Write new value for Boolean setting
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="value">The new boolean value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function write(ByVal setting_option As SETTINGS_OPTIONS, ByVal value As Boolean) As Boolean
        ' Booleans are stored as "YES"/"NO"; the public read turns these back into "True"/"False".
        Return write(setting_option, "VALUE", CStr(IIf(value, "YES", "NO")))

    End Function

    ''' <summary>
    ''' Read setting from xml file
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="key">The option key of setting</param>
    ''' <returns>String with each specific settings value</returns>
    ''' <remarks></remarks>
    Private Shared Function read(ByVal setting_option As SETTINGS_OPTIONS, ByVal key As String) As String
        Dim settings_doc As New XmlDocument
        Dim setting_node As XmlElement
        Dim setting_name As String = get_setting_name(setting_option)

        Try
            If Not My.Computer.FileSystem.FileExists(xml_path) Then
                Return ""
            ElseIf System.IO.File.ReadAllText(xml_path).Length = 0 Then
                Return ""
            End If

            settings_doc = New XmlDocument
            settings_doc.Load(xml_path)
            setting_node = CType(settings_doc.SelectSingleNode("SETTINGS" + "/" + setting_name), XmlElement)

            'Value of enum not exist in attribute 
            If setting_node Is Nothing OrElse Not setting_node.HasAttribute(key) Then
                Return ""
            End If

            'Because of special symbol characters (greek , paths) we should convert the value from base64
            'and then from utf8
            Dim ascii_encoding() As Byte = System.Convert.FromBase64String(setting_node.GetAttribute(key))
            Return System.Text.Encoding.UTF8.GetString(ascii_encoding)
        Catch ex As Exception
            LOG(ex, "XML read settings error")
            Return ""
        Finally
            settings_doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Read setting from xml file
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <returns>String with each specific settings value</returns>
    ''' <remarks></remarks>
    Friend Shared Function read(ByVal setting_option As SETTINGS_OPTIONS) As String
        Dim value As String = SETTINGS.read(setting_option, "VALUE")

        ' Any stored "YES"/"NO", including one written as a string, comes back as "True"/"False".
        If value.Equals("YES") OrElse value.Equals("NO") Then
            Return CStr(value.Equals("YES"))
        End If

        Return value
    End Function

    ''' <summary>
    ''' Delete setting from xml file
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <param name="key">The option key of setting</param>
    ''' <returns>True if the settings file was updated</returns>
    ''' <remarks></remarks>
    Private Shared Function remove(ByVal setting_option As SETTINGS_OPTIONS, ByVal key As String) As Boolean
        Dim settings_doc As New XmlDocument
        Dim setting_node As XmlElement
        Dim setting_name As String = get_setting_name(setting_option)

        Try
            If Not My.Computer.FileSystem.FileExists(xml_path) Then
                Return False
            End If

            settings_doc = New XmlDocument
            settings_doc.Load(xml_path)
            setting_node = CType(settings_doc.SelectSingleNode("SETTINGS" + "/" + setting_name), XmlElement)

            If setting_node IsNot Nothing AndAlso setting_node.HasAttribute(key) Then
                setting_node.RemoveAttribute(key)
            End If

            settings_doc.Save(xml_path)
            settings_doc = Nothing

            Return True
        Catch ex As Exception
            LOG(ex, "XML delete settings error")
            Return False
        Finally
            settings_doc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delete setting from xml file
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <returns>True if the settings file was updated</returns>
    ''' <remarks></remarks>
    Friend Shared Function remove(ByVal setting_option As SETTINGS_OPTIONS) As Boolean
        Return SETTINGS.remove(setting_option, "VALUE")
    End Function


    ''' <summary>
    ''' Deletes the whole file; the next write recreates it.
    ''' </summary>
    Friend Shared Function clear() As Object
        Return FILE_FOLD.file_delete(xml_path)
    End Function

    Friend Shared Function get_mru_list() As String()
        Dim mru_list() As String = {}
        Dim mru_setting As String = SETTINGS.read(SETTINGS_OPTIONS.MRU_LIST)

        ' An empty setting yields an empty array rather than one empty entry.
        If mru_setting <> "" Then
            ' Entries are joined with "@", so an item containing "@" is read back as two entries.
            mru_list = mru_setting.Split("@"c)
        End If

        Return mru_list
    End Function

    ''' <summary>
    ''' Add item on mru list settings
    ''' </summary>
    Friend Shared Sub add_mru_item(mru_item As String)
        Const mru_max As Integer = 15 'mru items

        Dim mru_list() As String = get_mru_list()
        Dim new_mru_items() As String = {mru_item}
        Dim item_index = Array.IndexOf(mru_list, mru_item)
        Dim mru_items_total_new As Integer

        ' An existing entry is moved to the front instead of being duplicated.
        If Not item_index < 0 Then
            mru_list = array_remove_at(mru_list, item_index)
        End If

        mru_items_total_new = mru_list.Length + 1
        Dim new_mru_list(mru_items_total_new - 1) As String

        new_mru_items.CopyTo(new_mru_list, 0)
        mru_list.CopyTo(new_mru_list, 1)

        ' Trims from the end so the oldest entries drop, e.g. 16 entries lose index 15 and keep
        ' 15.
        If Not new_mru_list.Length < mru_max Then
            For i = new_mru_list.Length - 1 To mru_max Step -1
                new_mru_list = array_remove_at(new_mru_list, i)
            Next
        End If

        write(SETTINGS_OPTIONS.MRU_LIST, String.Join("@", new_mru_list))
    End Sub

    Friend Shared Sub remove_mru_item(mru_item As String)

        Dim mru_list() As String = get_mru_list()
        Dim new_mru_items() As String = {mru_item}

        ' Only the first occurrence is removed; the list is rewritten even when the item was
        ' absent.
        If Not Array.IndexOf(mru_list, mru_item) < 0 Then
            mru_list = array_remove_at(mru_list, Array.IndexOf(mru_list, mru_item))
        End If

        write(SETTINGS_OPTIONS.MRU_LIST, String.Join("@", mru_list))

    End Sub

    ''' <summary>
    ''' Get the name of setting
    ''' </summary>
    ''' <param name="setting_option">The option for the setting</param>
    ''' <returns>The name of settings</returns>
    ''' <remarks></remarks>
    Private Shared Function get_setting_name(setting_option As SETTINGS_OPTIONS) As String
        ' The XML element name is the enum member name, so renaming a member orphans its stored
        ' value.
        Return [Enum].GetName(setting_option.GetType, setting_option)
    End Function

    Public Shared Function converToEnum(Of EnumType)(ByVal enumValue As String) As EnumType
        ' The string is parsed against EnumType; an
        ' unknown name throws.
        Return CType([Enum].Parse(GetType(EnumType), enumValue), EnumType)
    End Function


End Class
