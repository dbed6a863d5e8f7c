' Shared helpers used across the application: per-user registry settings, a mass calculation from
' two constant pairs, small array edits, control centering, a remembered folder, export and sheet
' names, main-thread detection, MD5 file hashing and string padding. registry_set and registry_get
' read and write string values under one subkey of HKEY_CURRENT_USER. last_path builds on them to
' remember the folder used last. The registry helpers and get_file_md5 catch their own errors and
' return Nothing, False or an empty string instead of throwing.
Imports System.Threading

Friend NotInheritable Class FUNCS

#Region "REGISTRY"
    Friend Shared Function registry_set(ByVal key_name$, ByVal key_value$) As Boolean
        Try
            Dim key As Microsoft.Win32.RegistryKey

            ' A failure to open for writing is treated like a missing key, and CreateSubKey is
            ' tried next; it also opens a key that already exists.
            Try : key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\COPERT", True)
            Catch ex As Exception : key = Nothing
            End Try

            If key Is Nothing Then
                key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\COPERT")
            End If

            ' Finally closes the key even if SetValue throws, and the outer Catch then turns that
            ' failure into False.
            Try : key.SetValue(key_name, key_value)
            Finally : key.Close()
            End Try

            Return True
        Catch ex As Exception : Return False
        End Try
    End Function
    Friend Shared Function registry_get(ByVal key_name$) As String
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Dim key_value$ = Nothing

        Try
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\COPERT", False)
            If key Is Nothing Then Return Nothing

            ' A missing value makes GetValue return Nothing, so ToString throws and the Catch
            ' yields Nothing, the same result as a missing subkey.
            key_value = key.GetValue(key_name).ToString
        Catch ex As Exception : key_value = Nothing
        Finally
            If key IsNot Nothing Then key.Close()
        End Try

        Return key_value
    End Function
#End Region

    Friend Shared Function mass_value(ByVal value#, ByVal type$) As Double
        Dim least_mass#, higher_mass#, res_mass#, val_type%

        ' The type may be a letter or a numeric code: "G" or 1 selects the first pair of
        ' constants, "D" or 2 the second, and anything else returns 0.
        If Not Integer.TryParse(type, val_type) Then val_type = -1

        If type = "G" Or val_type = 1 Then
            least_mass = 0.75
            higher_mass = 0.79
        ElseIf type = "D" Or val_type = 2 Then
            least_mass = 0.8368
            higher_mass = 0.89
        Else
            Return 0.0
        End If

        ' Example with type G and value 10: 0.75*90 = 67.5 and 0.79*10 = 7.9, so the result is 1 -
        ' 67.5/75.4, about 0.1048. Value 0 gives 0 and value 100 gives 1.
        res_mass = 1.0 - (least_mass * (100 - value)) / ((least_mass * (100 - value)) + (higher_mass * value))

        Return res_mass
    End Function
    Friend Shared Function if_null_number(ByVal obj As Object, ByVal dNumber As Double) As Double
        ' A value that is not DBNull goes through an implicit conversion to Double, so a value
        ' that cannot convert throws.
        If IsDBNull(obj) Then Return dNumber Else Return obj
    End Function
    Friend Shared Function get_rand_string(ByVal length As Integer) As String
        ' The "n" format gives 32 hex digits, so length must be from 0 to 32 or Substring throws.
        Return Guid.NewGuid().ToString("n").Substring(0, length)
    End Function

#Region "ARRAY OPERS"
    ''' <summary>
    ''' Grows the ByRef array by one and stores newValue in the new last slot, so {a,b} becomes
    ''' {a,b,c}. The caller's variable then refers to the resized array.
    ''' </summary>
    Friend Shared Sub array_insert(Of T)(ByRef sourceArray() As T,
                       ByVal newValue As T)
        Dim index As Integer
        Dim oldLength As Integer = sourceArray.Length
        'add 1 to length of source array
        ReDim Preserve sourceArray(sourceArray.Length)
        'loop from bottom of array to 'oldLength' 
        'which is currently the last item
        For index = sourceArray.Length - 2 To oldLength Step -1
            'update current element with the one above it
            sourceArray(index + 1) = sourceArray(index)
        Next
        'set the new item in it's place
        sourceArray(oldLength) = newValue
    End Sub
    ''' <summary>
    ''' Removes the first element that matches newValue, testing reference identity first and value
    ''' equality second. The caller's array is replaced by one that is one element shorter, or left
    ''' untouched if nothing matches.
    ''' </summary>
    Friend Shared Sub array_remove(Of T)(ByRef sourceArray() As T, ByVal newValue As Object)
        Dim arrayLength As Integer = sourceArray.Length
        Dim from As Integer = 0
        Dim [to] As Integer = arrayLength - from
        Dim responsePosition As Integer = -1
        Dim currentValue As Integer = 0

        Try
            For Each sourceItem As Object In sourceArray
                'compare the current item to the one we want to remove
                If sourceItem Is newValue Then
                    'found the value, store and exit
                    responsePosition = currentValue
                    Exit For
                End If
                'increment our current value
                currentValue += 1
            Next
        Catch ex As Exception
            responsePosition = -1
        End Try

        ' The second pass uses late-bound = comparison, which matches equal strings or numbers
        ' held in distinct objects. Comparison errors leave the position at -1.
        If responsePosition < 0 Then
            currentValue = 0
            Try
                For Each sourceItem As Object In sourceArray
                    'compare the current item to the one we want to remove
                    If sourceItem = newValue Then
                        'found the value, store and exit
                        responsePosition = currentValue
                        Exit For
                    End If
                    'increment our current value
                    currentValue += 1
                Next
            Catch ex As Exception
                responsePosition = -1
            End Try
        End If


        If responsePosition >= 0 Then
            ' anything before stays the same the anything after must be moved 
            ' since it's only depleting one item in length we'll shift everything
            ' from the referenced point down 1 place (overwriting the item to be removed)

            Dim output([to] - 2) As T
            ' Removing b from {a,b,c} at position 1: output has length 2, the first copy takes a,
            ' and the second copies c to index 1.
            If [to] > 1 Then
                Array.Copy(sourceArray, from, output, 0, responsePosition)
                Array.Copy(sourceArray, responsePosition + 1, output, responsePosition, arrayLength - (responsePosition + 1))
            End If
            sourceArray = output
        End If
    End Sub
    ''' <summary>
    ''' Returns a new array without the element at index and leaves arr unchanged; an index outside
    ''' the bounds throws. For example, {a,b,c,d} with index 2 gives {a,b,d}.
    ''' </summary>
    Friend Shared Function array_remove_at(Of T)(ByVal arr() As T, ByVal index As Integer) As T()
        Dim uBound As Integer = arr.GetUpperBound(0)
        Dim lBound As Integer = arr.GetLowerBound(0)
        Dim arrLen As Integer = uBound - lBound

        If index < lBound OrElse index > uBound Then
            Throw New ArgumentOutOfRangeException(
                String.Format("Index must be from {0} to {1}.", lBound, uBound))

        Else
            ' create an array 1 element less than the input array
            Dim outArr(arrLen - 1) As T
            ' copy the first part of the input array
            Array.Copy(arr, 0, outArr, 0, index)
            ' then copy the second part of the input array
            Array.Copy(arr, index + 1, outArr, index, uBound - index)

            Return outArr
        End If
    End Function
#End Region

    Friend Shared Sub CenterHorizontally(ByVal control As Control)
        Dim parent As Rectangle = control.Parent.ClientRectangle
        ' The / operator yields a Double that is rounded to even when assigned to Left, so a gap
        ' of 101 pixels gives 50.5, which becomes 50.
        control.Left = (parent.Width - control.Width) / 2
    End Sub
    Friend Shared Sub CenterVertically(ByVal control As Control)
        Dim parent As Rectangle = control.Parent.ClientRectangle
        control.Top = (parent.Height - control.Height) / 2
    End Sub

    Friend Shared Sub end_app()
        Dim thisProc As Process = Process.GetCurrentProcess()
        ' Kill ends the process at once, so no form-closing events or pending Finally blocks run.
        thisProc.Kill()
    End Sub

#Region "PATHS"

    Friend Shared Property last_path() As String
        Get
            ' IIf evaluates both branches, so the registry is read twice. An unset value comes
            ' back as Nothing, which compares equal to "" and selects the Desktop.
            Dim last_supp_path As String = IIf(FUNCS.registry_get("last_path") = "",
                                               My.Computer.FileSystem.SpecialDirectories.Desktop,
                                               FUNCS.registry_get("last_path"))
            If System.IO.File.Exists(last_supp_path) OrElse System.IO.Directory.Exists(last_supp_path) Then
                ' A remembered file path is reduced to its folder, so ...\data\run.cop becomes
                ' ...\data.
                Dim attr As IO.FileAttributes = System.IO.File.GetAttributes(last_supp_path)

                If Not ((attr And IO.FileAttributes.Directory) = IO.FileAttributes.Directory) Then
                    last_supp_path = IO.Path.GetDirectoryName(last_supp_path)
                End If
            Else
                last_supp_path = My.Computer.FileSystem.SpecialDirectories.Desktop
            End If

            If Not IO.Directory.Exists(last_supp_path) Then
                last_supp_path = My.Computer.FileSystem.SpecialDirectories.Desktop
            End If

            ' Always ends with a backslash, so callers can append a file name directly.
            If Not last_supp_path.Last().Equals("\"c) Then last_supp_path &= "\"

            Return last_supp_path
        End Get
        Set(ByVal value As String)
            ' The setter stores whatever it is given, file or folder; the getter normalizes it on
            ' each read.
            FUNCS.registry_set("last_path", value)
        End Set
    End Property
#End Region

#Region "EXPORT FUNCS"
    Friend Shared ReadOnly Property export_name() As String
        Get
            Dim name_export$ = ""
            ' Only the caption of the active MDI child contributes, with spaces replaced. Without
            ' an active MDI container, the name starts with just the underscore and the project
            ' name.
            If Form.ActiveForm IsNot Nothing AndAlso Form.ActiveForm.IsMdiContainer Then
                If Form.ActiveForm.ActiveMdiChild IsNot Nothing Then
                    name_export &= Form.ActiveForm.ActiveMdiChild.Text.Replace(" ", "_")
                End If
            End If
            name_export &= "_" & PROJECT.properties.Name


            ' Strips characters that Windows forbids in file names and replaces spaces, so "Fleet:
            ' A/B" becomes "Fleet_AB".
            Return New String(name_export.Where(Function(ByVal c As Char) Not "<>:""\/|?*".Any(Function(rc) c = rc)).ToArray).Replace(" ", "_")
        End Get
    End Property


#End Region

    Friend Shared Function CheckForMainThread() As Boolean
        ' The current thread is not STA, not a background thread,
        ' and not generated from a thread pool (which must assume
        ' that it can be a background thread), so it must be the
        ' main thread.
        If (Thread.CurrentThread.GetApartmentState() =
            Threading.ApartmentState.STA AndAlso
            Not Thread.CurrentThread.IsBackground AndAlso
            Not Thread.CurrentThread.IsThreadPoolThread AndAlso
            Thread.CurrentThread.IsAlive) Then
            ' On a qualifying thread, walks the call stack and returns True only if the entry
            ' assembly's entry point is one of its frames, which holds on the thread running Main.
            Dim main As System.Reflection.MethodInfo =
                System.Reflection.Assembly.GetEntryAssembly().EntryPoint
            Dim st As New StackTrace()
            Dim asf As StackFrame() = st.GetFrames()
            For i As Integer = asf.Length - 1 To 0 Step -1
                Dim [sf] As StackFrame = asf([i])
                If CType([sf].GetMethod(),
                    System.Reflection.MethodBase) Is main Then
                    Return True
                End If
            Next [i]
        End If
        Return False
    End Function

    Friend Shared Function get_file_md5(ByVal file_path As String) As String
        Try
            If My.Computer.FileSystem.FileExists(file_path) = True Then
                Dim fs As New IO.FileStream(file_path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 8192)
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                Try
                    ' The hash is read from md5.Hash after ComputeHash, and Finally closes the
                    ' stream even if hashing throws.
                    md5.ComputeHash(fs)
                Finally
                    fs.Close()
                End Try
                Dim hash() As Byte = md5.Hash
                md5.Dispose()
                Dim sb As New Text.StringBuilder
                Dim bt As Byte
                For Each bt In hash
                    ' Each byte becomes two uppercase hex digits, giving 32 characters. Missing
                    ' files and errors give "".
                    sb.Append(String.Format("{0:X2}", bt))
                Next
                Return sb.ToString
            Else
                Return ""
            End If
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Error calculating MD5")
            Return ""
        End Try
    End Function

    Public Shared Function PadCenter(ByVal s As String, ByVal width As Integer, ByVal c As Char) As String
        If s Is Nothing OrElse width <= s.Length Then Return s
        Dim padding As Integer = width - s.Length
        ' For "ab" with width 7, padding is 5 and the left target is 2 + 2.5 = 4.5.
        ' Convert.ToInt32 rounds that to even, 4, giving "  ab", and right padding then gives "
        ' ab   ".
        Return s.PadLeft(Convert.ToInt32(s.Length + padding / 2), c).PadRight(width, c)
    End Function

    Public Shared Function clear_sheet_name(ByVal sheet_name As String) As String
        Dim sn = sheet_name

        ' Drops characters not allowed in sheet names, replaces spaces, uppercases the result and
        ' keeps at most 30 characters, so "Road [A]: total" becomes "ROAD_A_TOTAL".
        Return Left(New String(sn.Where(Function(ByVal c As Char) Not "\/*[]:?".Any(Function(rc) c = rc)).ToArray).Replace(" ", "_").ToUpper, 30)
    End Function
End Class
