''' <summary>
''' Holds public, per-instance Color fields for header, data and box groups, each with a font, fill
''' and border colour; the data group has separate fills for even and odd rows.
''' </summary>
Public Class export_colors
    Public header_font As Color = Color.FromArgb(255, 255, 255)
    Public header_fill As Color = Color.FromArgb(0, 153, 220)
    Public header_border As Color = Color.FromArgb(218, 220, 221)
    Public data_even_fill As Color = Color.FromArgb(255, 255, 255)
    Public data_odd_fill As Color = Color.FromArgb(240, 245, 255)
    Public data_font As Color = Color.FromArgb(0, 0, 0)
    Public data_border As Color = Color.FromArgb(218, 220, 221)
    Public box_font As Color = Color.FromArgb(255, 255, 255)
    Public box_fill As Color = Color.FromArgb(0, 153, 220)
    Public box_border As Color = Color.FromArgb(218, 220, 221)

End Class
