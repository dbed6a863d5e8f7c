Namespace My.Resources
    ''' <summary>
    ''' The program's pictures. The pictures themselves are not part of the sources: each one is a
    ''' blank placeholder, of the size that its name gives (else 32 pixels).
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Each call makes a new square bitmap of the given side with nothing drawn on it, so every
        ''' property below holds its own instance; blank(16) gives 16 by 16 pixels.
        ''' </summary>
        Private Function blank(size As Integer) As Bitmap
            Return New Bitmap(size, size)
        End Function
        ''' <summary>
        ''' Each property is set once, when the module is first used, and every read returns that
        ''' same object. The splash picture is not square, so it is built directly at 480 by 320.
        ''' </summary>
        Friend ReadOnly Property splash As Bitmap = New Bitmap(480, 320)
        ''' <summary>
        ''' The icon is made from the handle of a 48 by 48 bitmap, matching the 48 in its name.
        ''' </summary>
        Friend ReadOnly Property copert_ico_48 As Icon = Icon.FromHandle(New Bitmap(48, 48).GetHicon())
        Friend ReadOnly Property xlsx_32 As Bitmap = blank(32)
        Friend ReadOnly Property xls_32 As Bitmap = blank(32)
        Friend ReadOnly Property csv_32 As Bitmap = blank(32)
        ''' <summary>
        ''' Names ending in 16 get 16 pixel squares.
        ''' </summary>
        Friend ReadOnly Property cancel_16 As Bitmap = blank(16)
        Friend ReadOnly Property copy_16 As Bitmap = blank(16)
        Friend ReadOnly Property paste_16 As Bitmap = blank(16)
        Friend ReadOnly Property copey_headers_16 As Bitmap = blank(16)
        Friend ReadOnly Property reset_16 As Bitmap = blank(16)
        Friend ReadOnly Property redo_16 As Bitmap = blank(16)
        Friend ReadOnly Property undo_16 As Bitmap = blank(16)
        Friend ReadOnly Property xls_16 As Bitmap = blank(16)
        Friend ReadOnly Property xlsx_16 As Bitmap = blank(16)
        ''' <summary>
        ''' Names without a size, such as these and the twelve numbered pictures below, fall back to
        ''' 32 pixels.
        ''' </summary>
        Friend ReadOnly Property error_report As Bitmap = blank(32)
        Friend ReadOnly Property ajax_loader As Bitmap = blank(32)
        Friend ReadOnly Property back As Bitmap = blank(32)
        Friend ReadOnly Property front As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0000_1 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0001_2 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0002_3 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0003_4 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0004_5 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0005_6 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0006_7 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0007_8 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0008_9 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0009_10 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0010_11 As Bitmap = blank(32)
        Friend ReadOnly Property num_black_0011_12 As Bitmap = blank(32)
    End Module
End Namespace
