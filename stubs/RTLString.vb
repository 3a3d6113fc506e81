' Stand-in for the outside right-to-left text helper (ExternalLanguage.BidiCore): tells whether
' a string holds a character of a right-to-left script.
Namespace ExternalLanguage.BidiCore
    Public NotInheritable Class RTLString
        Public Shared Function IsAnyCharacterRightToLeft(text As String) As Boolean
            If text Is Nothing Then Return False
            For Each c As Char In text
                ' Hebrew, Arabic, Syriac, Thaana, NKo, Samaritan, Mandaic and their presentation forms.
                If (c >= ChrW(&H590) AndAlso c <= ChrW(&H8FF)) OrElse (c >= ChrW(&HFB1D) AndAlso c <= ChrW(&HFDFF)) OrElse
                   (c >= ChrW(&HFE70) AndAlso c <= ChrW(&HFEFF)) Then Return True
            Next
            Return False
        End Function
    End Class
End Namespace
