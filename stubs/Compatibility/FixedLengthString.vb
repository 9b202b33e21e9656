' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString, which is not to be had
' here: a text that always holds exactly n characters, padded with spaces, longer text cut.
Namespace VB6
    Public Class FixedLengthString
        Private ReadOnly m_Length As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Length = MaxChars
            Value = ""
        End Sub

        Public Property Value As String
            Get
                Return m_Value
            End Get
            Set(ByVal text As String)
                If text Is Nothing Then text = ""
                If text.Length > m_Length Then text = text.Substring(0, m_Length)
                m_Value = text.PadRight(m_Length)
            End Set
        End Property
    End Class
End Namespace
