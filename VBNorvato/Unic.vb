''' <summary>
''' Turns a date into a six-character code: a letter from the year, then five base-36 digits
''' counting seconds, with each month counted as 31 days. The code repeats every 26 years and for
''' dates that yield the same count.
''' </summary>
Public Class Unic
    Public Shared Function GetUnicName6(Optional ByVal dd As String = "", Optional ByVal NotUseHour As Boolean = False) As String
        Dim base36 As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Dim s1, s2, s3, s4, s5, s6 As Long
        Dim answer As String
        Dim lad As Date

        ' A dd that is not a date, including "", falls back to Now; CDate parses using the current
        ' culture.
        If Not IsDate(dd) Then
            lad = Now
        Else
            lad = CDate(dd)
        End If

        answer = Mid(base36, Year(lad) Mod 26 + 1, 1)
        s6 = Month(lad) * 2678400            ' 31*24*3600
        s6 = s6 + Day(lad) * 86400           ' 24*3600
        If NotUseHour Then
            ' With NotUseHour the hour is fixed at 1, so codes from the same day and minute match
            ' across hours.
            s6 = s6 + 3600
        Else
            s6 = s6 + Hour(lad) * 3600           ' 60 * 60
        End If
        s6 = s6 + Minute(lad) * 60           ' 60
        s6 = s6 + Second(lad)
        ' The largest count, 34905599, is under 36^5, so five digits always fit. For example,
        ' January 1 at 00:00:00 gives 2764800 and digits 1, 23, 9, 12, 0, which map to "BXJMA".
        s5 = Int(s6 / (36 * 36 * 36 * 36))          '1679616
        s6 = s6 - s5 * (36 * 36 * 36 * 36)
        s4 = Int(s6 / (36 * 36 * 36))               '46656
        s6 = s6 - s4 * (36 * 36 * 36)
        s3 = Int(s6 / (36 * 36))                    '1296
        s6 = s6 - s3 * (36 * 36)
        s2 = Int(s6 / 36)                           '36
        s6 = s6 - s2 * 36
        s1 = s6                                     '1
        answer = answer + Mid(base36, s5 Mod 36 + 1, 1)
        answer = answer + Mid(base36, s4 Mod 36 + 1, 1)
        answer = answer + Mid(base36, s3 Mod 36 + 1, 1)
        answer = answer + Mid(base36, s2 Mod 36 + 1, 1)
        answer = answer + Mid(base36, s1 Mod 36 + 1, 1)
        Return answer

    End Function
End Class
