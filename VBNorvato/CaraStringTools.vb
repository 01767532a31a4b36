' Tests strings against regular expressions; the named checks pass whole-string patterns to
' isInSequence.
Imports System.text.RegularExpressions
Public Class CaraStringTools

    Public Function isAlpaNumeric(ByVal s As String) As Boolean
        Return isInSequence(s, "^[0-9a-zA-Z]*$")
    End Function

    Public Function isAlpabetOnly(ByVal s As String) As Boolean
        Return isInSequence(s, "^[a-zA-Z]*$")
    End Function


    ''' <summary>
    ''' Patterns ending in * accept zero characters, so an empty string passes both named checks.
    ''' </summary>
    Public Function isInSequence(ByVal s As String, Optional ByVal seq As String = "[1-9a-zA-Z]*") As Boolean
        Dim r_expr As New Regex(seq)

        If r_expr.IsMatch(s) Then Return True
        Return False
    End Function

End Class
