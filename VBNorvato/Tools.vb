''' <summary>
''' Helpers that make a random hex string from input text, write a number in a base from 2 to 36,
''' and format a date month-first with a 12-hour clock and AM or PM.
''' </summary>
Public Module Tools

    Private Const cAlphaHex As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    ' Génére un chaine aléatoire a partir d'une sting
    ' Optimisé pour le SSO
    Public Function StrAleatoire(ByVal s As String, Optional ByVal max As Integer = 10) As String

        Dim ret As String = ""
        Dim i As Integer = 0
        Dim alea(3) As Byte

        ' optimisation du traitement
        If s.Length > max Then s = s.Substring(0, max)

        Using rng As New Security.Cryptography.RNGCryptoServiceProvider()
            For i = 0 To s.Length - 1

                rng.GetBytes(alea)
                ' Each character adds the hex of a random whole number below its code: 'A' (65)
                ' with a factor of 0.5 from the four random bytes gives 32, "20".
                ret = ret & Hex(Int((Asc(s.Chars(i)) * (BitConverter.ToUInt32(alea, 0) / 4294967296.0))))

            Next
        End Using

        Return ret

    End Function

    Public Function HexAlpha(ByVal l As Long, Optional ByVal n As Integer = 36) As String

        Dim lTmp As Long
        Dim lQuotient As Long
        Dim lModule As Long
        Dim ret As String = ""

        ' check bases
        If n > 36 Then n = 36
        If n < 2 Then n = 2

        lTmp = l
        ' Digits are built from least significant up: 255 in base 16 gives remainder 15 ("F") and
        ' quotient 15, which is below 16 and becomes the leading "F", so "FF".
        lQuotient = lTmp \ n
        lModule = lTmp Mod n
        ret = cAlphaHex.Substring(CInt(lModule), 1) & ret

        If lQuotient > 0 Then
            Do While lQuotient >= n
                lTmp = lQuotient
                lQuotient = lTmp \ n
                lModule = lTmp Mod n
                ret = cAlphaHex.Substring(CInt(lModule), 1) & ret
            Loop
            ret = cAlphaHex.Substring(CInt(lQuotient), 1) & ret
        End If

        Return ret

    End Function

    Public Function FormatToUK(ByVal d As DateTime) As String

        Dim dateD As Date
        Dim dateH As Date
        Dim ret As String

        dateD = CDate(d.ToShortDateString)
        dateH = d
        ret = "PM"

        'approximation de l'heure
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, dateD, dateH) < 43200 Then ret = "AM"
        Return Format(d, "MM/dd/yyyy hh:mm:ss ") & ret

    End Function

End Module
