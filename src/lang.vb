''' <summary>
''' The texts of the active language, loaded by XML.SetLanguage.
''' </summary>
Module lang

    Friend texts As New Dictionary(Of String, String)

    ''' <summary>
    ''' The text of key in the active language; an unknown key gives the key itself.
    ''' </summary>
    Public Function getText(ByVal key As String) As String
        Dim text As String = Nothing
        If texts.TryGetValue(key, text) Then Return text
        Return key
    End Function

End Module
