' Stand-in for the outside library PMTranslate (see README): translation of UI text from English
' (table translations), written from its callers in src/ (modTranslate, Review). A text with no
' translation comes back as it is.

Namespace PMTranslate

    Public Class clsPMTranslate
        Inherits Global.DB.PMTable

        Public LanguageCode As String = "English"

        ' the translations of m_LoadedCode, read once
        Private m_Loaded As Dictionary(Of String, String)
        Private m_LoadedCode As String

        Public Function TranslateByEnglish(ByVal EnglishText As String) As String
            If Len(EnglishText) = 0 OrElse Len(LanguageCode) = 0 OrElse LanguageCode = "English" Then Return EnglishText
            If m_Loaded Is Nothing OrElse m_LoadedCode <> LanguageCode Then Load()
            Dim sTranslation As String = Nothing
            If m_Loaded.TryGetValue(EnglishText.Trim(), sTranslation) Then Return sTranslation
            Return EnglishText
        End Function

        Private Sub Load()
            Dim sColumns() As String = Nothing, sData() As String = Nothing, nCount As Integer
            If Query("SELECT [English], [Translation] FROM translations WHERE [LanguageCode] = ?", sColumns, sData, nCount, LanguageCode) <> 0 Then
                Throw New Exception(LastError)
            End If
            m_Loaded = New Dictionary(Of String, String)
            For i As Integer = 0 To nCount - 1
                m_Loaded(sData(i * 2)) = sData(i * 2 + 1)
            Next
            m_LoadedCode = LanguageCode
        End Sub
    End Class

End Namespace
