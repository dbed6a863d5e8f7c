Imports System.Runtime.CompilerServices


Public Module EXTENSIONS

    ''' <summary>
    ''' Copies every entry of the source; a key already in the destination keeps its value unless
    ''' replace_existing_properties is True.
    ''' </summary>
    <Extension()>
    Public Sub CopyPropertiesFrom(ByVal dest_propertiesdictionary As System.Collections.IDictionary, ByVal source_propertiesdictionary As System.Collections.IDictionary, Optional ByVal replace_existing_properties As Boolean = False)
        For Each kvp As System.Collections.DictionaryEntry In source_propertiesdictionary
            If replace_existing_properties OrElse Not dest_propertiesdictionary.Contains(kvp.Key) Then
                dest_propertiesdictionary(kvp.Key) = kvp.Value
            End If
        Next
    End Sub

End Module
