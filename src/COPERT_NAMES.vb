''' <summary>
''' Holds a fixed map from a short numeric id to a bracketed unit label ("[kg]", "[t]" or "[TJ]"),
''' built once in the constructor. getUnit indexes the map directly, so an id not in the map raises
''' KeyNotFoundException rather than returning Nothing.
''' </summary>
Public Class copert_names
    Private results As Dictionary(Of Int16, String)
    Private factors As Dictionary(Of Int16, String)

    Public Sub New()
        results = New Dictionary(Of Short, String)
        factors = New Dictionary(Of Short, String)
        initResults()
    End Sub

    Private Sub initResults()
        ' Dictionary.Add throws on a repeated key, so each id may appear only once in this list.
        results.Add(27, "[kg]")
        results.Add(24, "[t]")
        results.Add(14, "[kg]")
        results.Add(6, "[t]")
        results.Add(1, "[t]")

        results.Add(11, "[t]")
        results.Add(16, "[kg]")
        results.Add(15, "[kg]")
        results.Add(5, "[TJ]")
        results.Add(26, "[kg]")
        results.Add(8, "[t]")
        results.Add(7, "[t]")
        results.Add(17, "[kg]")
        results.Add(10, "[t]")
        results.Add(20, "[t]")
        results.Add(21, "[t]")
        results.Add(2, "[t]")
        results.Add(25, "[t]")
        results.Add(13, "[kg]")
        results.Add(4, "[t]")
        results.Add(18, "[kg]")
        results.Add(12, "[t]")
        results.Add(3, "[t]")
        results.Add(19, "[kg]")

        results.Add(23, "[t]")
        results.Add(22, "[t]")
        results.Add(29, "[t]")
        results.Add(28, "[t]")
    End Sub

    ''' <summary>
    ''' Short and Int16 are the same type, so callers pass the id without conversion.
    ''' </summary>
    Public Function getUnit(ByVal id As Int16) As String
        Return results.Item(id)
    End Function

End Class
