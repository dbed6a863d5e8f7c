''' <summary>
''' Keeps the CHECK_AUTO preference in memory and persists it through SETTINGS whenever the property
''' value actually changes.
''' </summary>
Friend NotInheritable Class PREFERENCES

    Friend Shared Sub read_from_xml()
        Dim _CHECK_AUTO As String = SETTINGS.read(SETTINGS_OPTIONS.CHECK_AUTO)
        ' A stored "true" in any letter case, or an empty value, means true. Because this assigns
        ' through the property, reading can itself trigger a write.
        CHECK_AUTO = _CHECK_AUTO.ToLower.Equals("true") OrElse _CHECK_AUTO.ToLower.Equals("")
    End Sub

    Friend Shared Sub write_to_xml()
        SETTINGS.write(SETTINGS_OPTIONS.CHECK_AUTO, CHECK_AUTO_local)
    End Sub

    Private Shared CHECK_AUTO_local As Boolean
    Friend Shared Property CHECK_AUTO As Boolean
        Get
            Return CHECK_AUTO_local
        End Get
        Set(ByVal value As Boolean)
            If Not CHECK_AUTO_local.Equals(value) Then
                CHECK_AUTO_local = value
                write_to_xml()
            End If
        End Set
    End Property


End Class
