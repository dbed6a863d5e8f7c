''' <summary>
''' The system information of the error report, as an HTML table.
''' </summary>
Friend Class WMI
    ''' <summary>
    ''' Six rows are appended in a fixed order inside one table, and the operating system and
    ''' program rows each carry their own 64-bit or 32-bit tag.
    ''' </summary>
    Friend Function get_info() As String
        Dim s As String = "<Table>"
        s &= row("Operating system", Environment.OSVersion.VersionString & If(Environment.Is64BitOperatingSystem, " (64-bit)", " (32-bit)"))
        s &= row("Runtime", Environment.Version.ToString())
        s &= row("Processors", Environment.ProcessorCount.ToString())
        s &= row("Program", VARS.COPERT_VERSION_STRING & If(Environment.Is64BitProcess, " (64-bit)", " (32-bit)"))
        s &= row("Culture", Globalization.CultureInfo.CurrentCulture.Name)
        s &= row("Screen", Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height)
        Return s & "</Table>"
    End Function

    ''' <summary>
    ''' Only the value is HTML-encoded, so a value like a&lt;b shows as text, while the name goes in
    ''' as it stands.
    ''' </summary>
    Private Shared Function row(name As String, value As String) As String
        Return "<TR><TD>" & name & ": </TD><TD>" & Net.WebUtility.HtmlEncode(value) & "</TD><TR>"
    End Function
End Class
