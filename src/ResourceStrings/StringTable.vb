Namespace ResourceStrings

''' <summary>
''' The program's numbered string table. Its texts are not part of this source: every id that has
''' no text gives an empty string.
''' </summary>
Public Module StringTable

    Private ReadOnly Texts As New Dictionary(Of Integer, String)

    Public Function GetString(ByVal Id As Integer) As String
        Dim Text As String = Nothing
        If Texts.TryGetValue(Id, Text) Then Return Text
        Return ""
    End Function

End Module

End Namespace
