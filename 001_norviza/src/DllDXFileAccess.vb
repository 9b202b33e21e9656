Module DllDXFileAccess
    ''' <summary>
    ''' With PassThru the text keeps only the characters in Chars; without it those characters are
    ''' removed. Nothing gives "".
    ''' </summary>
    Friend Function fkt_StrFilter(ByVal text As String, ByVal Chars As String, Optional ByVal PassThru As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder
        If text Is Nothing Then Return ""
        For Each c As Char In text
            If Chars.IndexOf(c) >= 0 = PassThru Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The text up to its first NUL character.
    ''' </summary>
    Friend Function fkt_TrimNull(ByRef sValue As String) As String
        Return clsFU.StripTerminator(sValue)
    End Function
End Module
