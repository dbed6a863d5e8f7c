' Reads the program's command-line arguments and validates them into the read-only paths and flags
' of this class. CheckInputs must run before those properties are read, because it fills their
' backing fields and returns the first error message, or an empty string when every check passes.
' GetComArg finds a flag and takes the argument after it as its value, and GetPathType classifies
' each path by its extension. CopOutputFile is derived from the output paths, while CountryId
' looks up its value from the A_COUNTRY table every time it is read.
Imports System.IO

Public Class ArgsInputs
    ''' <summary>
    ''' The backing fields, such as _InputFile, are assigned only inside CheckInputs. Until then the
    ''' paths are empty, and ConvertFile is Nothing.
    ''' </summary>
    Public ReadOnly Property InputFile As String = String.Empty
    Public ReadOnly Property ConvertFile As String
    Public ReadOnly Property OutputFileFactors As String = String.Empty
    Public ReadOnly Property OutputFileBreakdown As String = String.Empty
    ''' <summary>
    ''' The .cop file sits beside the factors output, or beside the breakdown output when there is
    ''' no factors path. For example, C:\out\r.xlsx gives C:\out\r.cop, and r.xlsx the r.cop of the current folder.
    ''' A convert-only run has neither path and no .cop file, so the path is empty.
    ''' </summary>
    Public ReadOnly Property CopOutputFile As String
        Get
            If Not String.IsNullOrEmpty(OutputFileFactors) Then
                Return Path.ChangeExtension(Path.GetFullPath(OutputFileFactors), ".cop")
            ElseIf Not String.IsNullOrEmpty(OutputFileBreakdown) Then
                Return Path.ChangeExtension(Path.GetFullPath(OutputFileBreakdown), ".cop")
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property KeepCopFile As Boolean
    Public ReadOnly Property NoEvapCalc As Boolean
    Public ReadOnly Property CountryId As Short
        Get
            ' Maps each CODE in A_COUNTRY to its COUNTRY_ID. ToDictionary throws if two rows share
            ' a CODE.
            Dim countrycod As New SortedDictionary(Of String, Short)(DATA_BASE.get_datatable("SELECT * FROM A_COUNTRY", BASE.sqlce_con, "A_COUNTRY", Nothing, False).Rows.Cast(Of DataRow).ToDictionary(Function(x) CStr(x("CODE")), Function(y) CShort(y("COUNTRY_ID"))))
            Dim cnt As Short = 0
            ' Any argument can select the country, not just one that follows a flag, once it is
            ' trimmed and upper-cased. The first match wins, and FirstOrDefault gives 0 when no
            ' argument is a code.
            cnt = My.Application.CommandLineArgs.Where(Function(x) countrycod.ContainsKey(x.Trim.ToUpper)).Select(Function(x) countrycod(x.Trim.ToUpper)).FirstOrDefault
            Return cnt
        End Get
    End Property

    ''' <summary>
    ''' An Index of -1 means the flag was not found. Value stays Nothing when the flag is the last
    ''' argument.
    ''' </summary>
    Private Class ComArgs
        Public Property Index As Integer
        Public Property Value As String
    End Class
    Private Function GetComArg(flag As String)
        Dim ret As New ComArgs
        ret.Index = -1
        ' Flags match case-insensitively and ignore surrounding spaces and quotes, and only the
        ' first occurrence counts. For example, "-I" "C:\d\a.json" gives Index 0 and Value
        ' C:\d\a.json. If a flag is followed by another flag, that next flag becomes its value.
        For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
            If My.Application.CommandLineArgs(i).ToLower.Trim.Trim(Chr(34)) = flag.ToLower.Trim Then
                ret.Index = i
                If My.Application.CommandLineArgs.Count >= i + 2 Then ret.Value = My.Application.CommandLineArgs(i + 1).Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ").Trim(Chr(34)).Trim
                Exit For
            End If
        Next i
        Return ret
    End Function
    Function GetPathType(path As String) As EXPIMP_TYPE
        If String.IsNullOrWhiteSpace(path) Then path = String.Empty
        ' The extension is compared without its dot and in lower case. For example, R.XLSM gives
        ' XLSX, and an empty or blank path gives NONE.
        Select Case IO.Path.GetExtension(path).Trim.ToLower.Replace(".", "")
            Case "xlsx", "xlsm" : Return EXPIMP_TYPE.XLSX
            Case "json" : Return EXPIMP_TYPE.JSON
            Case Else : Return EXPIMP_TYPE.NONE
        End Select
    End Function
#Region "constructors"
    Public Sub New()

    End Sub
#End Region

    ''' <summary>
    ''' Fields assigned before a failing check keep their values. The checks run in order: both
    ''' output types are compared only after both paths are read, and CopOutputFile needs those
    ''' paths to be set.
    ''' </summary>
    Function CheckInputs() As String
        Dim arginput As New ComArgs
        arginput = GetComArg("-i")
        If String.IsNullOrEmpty(arginput.Value) Then
            Return "Cannot find input filepath in command parameters."
        Else
            _InputFile = arginput.Value
            If Not My.Computer.FileSystem.FileExists(_InputFile) Then Return "Cannot find input file."
            If GetPathType(_InputFile) = EXPIMP_TYPE.NONE Then Return "Unsupported input file format."
        End If
        arginput = GetComArg("-oC")
        If Not String.IsNullOrEmpty(arginput.Value) Then
            _ConvertFile = arginput.Value
            If Not My.Computer.FileSystem.FileExists(_InputFile) Then Return "Cannot find input filepath."
            If GetPathType(_ConvertFile) = EXPIMP_TYPE.NONE Then Return "Unsupported convert file format."
            ' A conversion must change the type, so only XLSX to JSON or JSON to XLSX is accepted.
            ' An .xlsm file counts as XLSX.
            If GetPathType(_InputFile) = GetPathType(_ConvertFile) Then Return "Input and Convert file file must not be the same type with convert file. Only avaliable for [XLSX => JSON] or [JSON => XLSX]. Please check your file paths."
        End If
        arginput = GetComArg("-oEF")
        If Not String.IsNullOrEmpty(arginput.Value) Then
            _OutputFileFactors = arginput.Value
            ' In debug mode, an existing output file is deleted first, so the existence check
            ' below passes.
            If IN_DEBUG_MODE Then file_delete(_OutputFileFactors)
            If My.Computer.FileSystem.FileExists(_OutputFileFactors) Then Return "Output file already exists."
            ' A relative path has its parent resolved against the current directory.
            Dim outdir As String = Directory.GetParent(_OutputFileFactors).FullName
            If Not My.Computer.FileSystem.DirectoryExists(outdir) Then Return "Cannot find part of the output path."
            If GetPathType(_OutputFileFactors) = EXPIMP_TYPE.NONE Then Return "Unsupported output file format."
        End If
        arginput = GetComArg("-oEB")
        If Not String.IsNullOrEmpty(arginput.Value) Then
            _OutputFileBreakdown = arginput.Value
            If IN_DEBUG_MODE Then file_delete(_OutputFileBreakdown)
            If My.Computer.FileSystem.FileExists(_OutputFileBreakdown) Then Return "Output file already exists."
            Dim outdir As String = Directory.GetParent(_OutputFileBreakdown).FullName
            If Not My.Computer.FileSystem.DirectoryExists(outdir) Then Return "Cannot find part of the output path."
            If GetPathType(_OutputFileBreakdown) = EXPIMP_TYPE.NONE Then Return "Unsupported output file format."
        End If
        ' At least one convert or output path is required. When both outputs are given they must
        ' share a type, so r.xlsx together with b.json fails.
        If String.IsNullOrEmpty(_ConvertFile) And String.IsNullOrEmpty(_OutputFileFactors) And String.IsNullOrEmpty(_OutputFileBreakdown) Then
            Return "Cannot find any output or convert filepath in command parameters."
        ElseIf Not String.IsNullOrEmpty(_OutputFileFactors) AndAlso Not String.IsNullOrEmpty(_OutputFileBreakdown) AndAlso Not GetPathType(_OutputFileFactors) = GetPathType(_OutputFileBreakdown) Then
            Return "All output file types must be the same."
        End If
        arginput = GetComArg("-keep")
        ' -keep must be an exact argument after trimming and lower-casing, with no quote
        ' stripping.
        _KeepCopFile = My.Application.CommandLineArgs.Any(Function(x) x.Trim.ToLower.Equals("-keep"))
        If IN_DEBUG_MODE Then file_delete(CopOutputFile)
        ' An existing .cop file is an error only when it is to be kept.
        If _KeepCopFile AndAlso My.Computer.FileSystem.FileExists(CopOutputFile) Then Return "Output cop file already exists."
        arginput = GetComArg("-noevap")
        ' -noevap takes no value, so its presence alone sets the flag.
        _NoEvapCalc = arginput.Index > -1

        Return String.Empty
    End Function

End Class
