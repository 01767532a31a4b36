''' <summary>
''' Localisation des dates, à des fins de stockages, conversions
''' </summary>
''' <remarks></remarks>
Public Class CaraDate

    ''' <summary>
    ''' The db fields are filled by the constructor from frenchDBFormat; dbDF holds the same pattern
    ''' as dbDFL, and dbTF the same as dbTFL.
    ''' </summary>
    Public dbDF As String             'dateformat de stockage dans la DB
    Public dbDFS As String             'dateformat 
    Public dbDFL As String             'dateformat 
    ''' <summary>
    ''' Either "FR" or "UK", matching the day/month order of the db patterns.
    ''' </summary>
    Public dbDTFN As String        'dateformatname

    Public dbTF As String             'dateformat de stockage dans la DB
    Public dbTFS As String             'dateformat 
    Public dbTFL As String             'dateformat 

    ''' <summary>
    ''' The s fields describe how the running system reads dates, detected once in the constructor;
    ''' sDF equals sDFL and sTF equals sTFL.
    ''' </summary>
    Public sDF As String               'dateformat systeme
    Public sDFS As String               'dateformat 
    Public sDFL As String               'dateformat 
    ''' <summary>
    ''' The conversion methods test this tag: when the system already reads dates in the input's
    ''' order, they hand the string straight to IsDate and CDate.
    ''' </summary>
    Public sDTFN As String           'dateformatname

    Public sTFS As String             'dateformat systeme
    Public sTFL As String               'dateformat 
    Public sTF As String                   'timeformat systeme


    ''' <summary>
    ''' The UK and FR sets differ only in day/month order; their time patterns are the same strings,
    ''' so both constructor branches can take the FR time constants.
    ''' </summary>
    Public Const UKDFL As String = "MM/dd/yyyy"
    Public Const UKTFL As String = "HH:mm:ss"      'timeformat defaut pour les dates english
    Public Const UKDFS As String = "MM/dd/yy"
    Public Const UKTFS As String = "HH:mm"         'timeformat defaut pour les dates english

    Public Const FRDFL As String = "dd/MM/yyyy"
    Public Const FRTFL As String = "HH:mm:ss"    'timeformat pour les dates francaises
    Public Const FRDFS As String = "dd/MM/yy"
    Public Const FRTFS As String = "HH:mm"    'timeformat pour les dates francaises

    ''' <summary>
    ''' Defaults to month-first (UK) storage patterns.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(ByVal frenchDBFormat As Boolean)
        ' The string is converted with the current culture, so the month it yields shows the
        ' system order: a day-first system reads 1/2/3 as the 1st of February (Month = 2, tagged
        ' FR), a month-first one as the 2nd of January (Month = 1, tagged UK).
        Dim testdate As Date = "1/2/3"
        If frenchDBFormat Then
            dbDTFN = "FR"
            dbDFS = FRDFS
            dbDFL = FRDFL
            dbDF = dbDFL
            dbTFS = FRTFS
            dbTFL = FRTFL
            dbTF = dbTFL

        Else
            dbDTFN = "UK"
            dbDFS = UKDFS
            dbDFL = UKDFL
            dbDF = dbDFL
            dbTFS = FRTFS
            dbTFL = FRTFL
            dbTF = dbTFL

        End If

        If testdate.Month = 2 Then
            sDTFN = "FR"
            sDFS = FRDFS
            sDFL = FRDFL
            sDF = sDFL
            sTFS = FRTFS
            sTFL = FRTFL
            sTF = sTFL
        Else
            sDTFN = "UK"
            sDFS = UKDFS
            sDFL = UKDFL
            sDF = sDFL
            sTFS = FRTFS
            sTFL = FRTFL
            sTF = sTFL
        End If
    End Sub


    ''' <summary>
    ''' Uses the long db patterns, e.g. FR storage gives dd/MM/yyyy HH:mm:ss; Format replaces the
    ''' slash with the current culture's date separator.
    ''' </summary>
    Public Function MakeDBDateString(ByVal d As Date) As String
        Return Format(d, dbDFL & " " & dbTFL)
    End Function

    ''' <summary>
    ''' Splits a day-first string such as "5/3/85 14:7" into six zero-padded strings {"05", "03",
    ''' "1985", "14", "07", "00"}. Returns Nothing when there are fewer than three slash parts, the
    ''' year is not numeric, or no hour:minute follows the date, so a date alone is rejected.
    ''' </summary>
    Public Function DATE_FRToArray(ByVal d As String) As String()

        'variables a retourner
        Dim annee As String       'yyyy
        Dim mois As String        'mm
        Dim jour As String       'dd
        Dim Heure As String       'hh
        Dim Minute As String       'nn
        Dim seconde As String      'ss

        'variables de travail
        Dim anneeTrav As String   'yyyy
        Dim moisTrav As String    'mm
        Dim jourTrav As String    'dd
        Dim HeureTrav As String      'hh
        Dim MinuteTrav As String     'nn
        Dim secondeTrav As String      'ss
        Dim timeOnlyString As String

        Dim sD() As String = Split(d, "/")
        If sD.Length < 3 Then Return Nothing

        sD(2) = sD(2).Trim

        ' The first space after the year starts the time part; the year field was trimmed, so a
        ' space found here follows at least one year character.
        If sD(2).IndexOf(" ") > 0 Then
            timeOnlyString = Trim(sD(2).Substring(sD(2).IndexOf(" ") + 1))

            sD(2) = sD(2).Substring(0, sD(2).IndexOf(" "))
        End If

        ' Prefixing "00" and keeping the last two characters pads "5" to "05", and also shortens
        ' longer text, e.g. "123" becomes "23".
        jourTrav = "00" & sD(0).Trim
        jourTrav = jourTrav.Substring(jourTrav.Length - 2)
        moisTrav = "00" & sD(1).Trim
        moisTrav = moisTrav.Substring(moisTrav.Length - 2)

        'gestion de la dimension de l'annee
        Try
            ' Years 71 to 98 get a "19" prefix (85 becomes 1985); anything else under 100,
            ' including 70 and 99, becomes 2000 + value (5 becomes 2005, 99 becomes 2099); larger
            ' years pass unchanged. A non-numeric year makes CInt throw, and the method returns
            ' Nothing.
            If CInt(sD(2)) > 70 And CInt(sD(2)) < 99 Then
                sD(2) = "19" & sD(2)
            ElseIf CInt(sD(2)) < 100 Then
                sD(2) = 2000 + CInt(sD(2))
            End If
        Catch ex As Exception : Return Nothing
        End Try

        annee = sD(2)
        annee = annee.Substring(0, 4)

        'determination du Time retourne
        Dim sT() As String = Split(timeOnlyString, ":")

        If sT.Length < 2 Then Return Nothing


        HeureTrav = "00" & sT(0).Trim
        HeureTrav = HeureTrav.Substring(HeureTrav.Length - 2)
        MinuteTrav = "00" & sT(1).Trim
        MinuteTrav = MinuteTrav.Substring(MinuteTrav.Length - 2)

        ' Seconds are optional and default to "00"; colon parts beyond the third are ignored.
        If sT.Length = 3 Then
            secondeTrav = "00" & sT(2).Trim
            secondeTrav = secondeTrav.Substring(secondeTrav.Length - 2)
        Else
            secondeTrav = "00"
        End If

        sD = Nothing
        sT = Nothing

        ' The order is day, month, year, hour, minute, second; the callers read the parts by these
        ' positions.
        Dim res(5) As String          'le tableau retourne
        res(0) = jourTrav
        res(1) = moisTrav
        res(2) = annee
        res(3) = HeureTrav
        res(4) = MinuteTrav
        res(5) = secondeTrav

        Return res

    End Function


    ''' <summary>
    ''' Month-first counterpart returning seven strings, the seventh "AM" or "PM". "12/25/99 3:05:09
    ''' PM" gives {"25", "12", "1999", "03", "05", "09", "PM"}: the day is moved first as in the FR
    ''' array, and the hour stays on the 12-hour clock for the caller to convert.
    ''' </summary>
    Public Function DATE_UKToArray(ByVal d As String) As String()

        'variables a retourner
        Dim annee As String       'yyyy
        Dim mois As String        'mm
        Dim jour As String       'dd
        Dim Heure As String       'hh
        Dim Minute As String       'nn
        Dim seconde As String      'ss
        Dim Unite As String       'AM PM

        'variables de travail
        Dim anneeTrav As String   'yyyy
        Dim moisTrav As String    'mm
        Dim jourTrav As String    'dd
        Dim HeureTrav As String      'hh
        Dim MinuteTrav As String     'nn
        Dim secondeTrav As String      'ss
        Dim UniteTrav As String       'AM PM
        Dim timeOnlyString As String

        Dim sD() As String = Split(d, "/")
        If sD.Length < 3 Then Return Nothing

        sD(2) = sD(2).Trim

        If sD(2).IndexOf(" ") > 0 Then
            timeOnlyString = Trim(sD(2).Substring(sD(2).IndexOf(" ") + 1))

            sD(2) = sD(2).Substring(0, sD(2).IndexOf(" "))
        End If

        moisTrav = "00" & sD(0).Trim
        moisTrav = moisTrav.Substring(moisTrav.Length - 2)
        jourTrav = "00" & sD(1).Trim
        jourTrav = jourTrav.Substring(jourTrav.Length - 2)

        'gestion de la dimension de l'annee
        Try
            ' Unlike the day-first parser, 70 to 99 map to 1970–1999 and 0 to 69 map to 2000–2069.
            If CInt(sD(2)) >= 70 And CInt(sD(2)) <= 99 Then
                sD(2) = 1900 + CInt(sD(2))
            ElseIf CInt(sD(2)) < 70 Then
                sD(2) = 2000 + CInt(sD(2))
            End If
        Catch ex As Exception : Return Nothing
        End Try

        annee = sD(2)
        annee = annee.Substring(0, 4)

        'determination du Time retourne
        Dim sT() As String = Split(timeOnlyString, ":")

        If sT.Length < 2 Then Return Nothing


        HeureTrav = "00" & sT(0).Trim
        HeureTrav = HeureTrav.Substring(HeureTrav.Length - 2)

        ' The marker is looked for in the last part and must follow at least one character;
        ' without it "AM" is set and the hour is kept as written. With four or more colon parts
        ' neither branch runs, leaving minute, second and marker as Nothing.
        If sT.Length = 2 Then
            'commence par l'extraction des AM PM
            If sT(1).IndexOf("PM") > 0 Then
                UniteTrav = "PM"
                sT(1) = Trim(sT(1).Substring(0, sT(1).IndexOf(UniteTrav)))
            ElseIf sT(1).IndexOf("AM") > 0 Then
                UniteTrav = "AM"
                sT(1) = Trim(sT(1).Substring(0, sT(1).IndexOf(UniteTrav)))
            Else : UniteTrav = "AM"
                sT(1) = Trim(sT(1))
            End If

            MinuteTrav = "00" & sT(1).Trim
            MinuteTrav = MinuteTrav.Substring(MinuteTrav.Length - 2)
            secondeTrav = "00"
        ElseIf sT.Length = 3 Then
            'commence par l'extraction des AM PM
            If sT(2).IndexOf("PM") > 0 Then
                UniteTrav = "PM"
                sT(2) = Trim(sT(2).Substring(0, sT(2).IndexOf(UniteTrav)))
            ElseIf sT(2).IndexOf("AM") > 0 Then
                UniteTrav = "AM"
                sT(2) = Trim(sT(2).Substring(0, sT(2).IndexOf(UniteTrav)))
            Else
                UniteTrav = "AM"
                sT(2) = Trim(sT(2))
            End If

            MinuteTrav = "00" & sT(1).Trim
            MinuteTrav = MinuteTrav.Substring(MinuteTrav.Length - 2)
            secondeTrav = "00" & sT(2).Trim
            secondeTrav = secondeTrav.Substring(secondeTrav.Length - 2)
        End If

        sD = Nothing
        sT = Nothing

        Dim res(6) As String          'le tableau retourne
        res(0) = jourTrav
        res(1) = moisTrav
        res(2) = annee
        res(3) = HeureTrav
        res(4) = MinuteTrav
        res(5) = secondeTrav
        res(6) = UniteTrav
        Return res

    End Function

    ''' <summary>
    ''' Converts day-first to month-first. When the system reads day-first, d itself goes to CDate
    ''' and the array only screens its form. Otherwise the parts are rebuilt month-first on a
    ''' 12-hour clock, so "25/12/2003 18:30" becomes "12/25/2003 06:30:00 PM" and is returned as
    ''' "12/25/2003 18:30:00".
    ''' </summary>
    Public Function DATE_FRToUK2(ByVal d As String) As String
        Dim sD() As String = Me.DATE_FRToArray(d)
        If sD Is Nothing Then Return ""

        Dim dt As Date

        If Me.sDTFN = "FR" Then
            If Not IsDate(d) Then Return ""
            dt = CDate(d)
        Else
            'conversion en format systeme puis reconversion en format MDY non AM/PM
            Dim H, M As Integer
            Dim uH As String
            Dim uUnite As String

            Try
                H = CInt(sD(3))
                M = CInt(sD(4))
            Catch ex As Exception : Return ""
            End Try

            uH = sD(3)

            ' Hour 0 becomes 12 AM, 12 stays 12 PM, 13 to 23 drop by 12 with PM, and 1 to 11 keep
            ' their text with AM.
            If H = 0 And M = 0 Then
                uH = "12"
                uUnite = "AM"
            ElseIf H = 12 And M = 0 Then
                uH = "12"
                uUnite = "PM"
            ElseIf H = 12 And M > 0 Then
                uUnite = "PM"
            ElseIf H = 0 And M > 0 Then
                uH = "12"
                uUnite = "AM"
            ElseIf H >= 13 Then
                uUnite = "PM"
                uH = "00" & (H - 12)
                uH = uH.Substring(uH.Length - 2)
            Else
                uUnite = "AM"
            End If

            Dim dtime As String = sD(1) & "/" & sD(0) & "/" & sD(2) & " " & uH & ":" & sD(4) & ":" & sD(5) & " " & uUnite

            If Not IsDate(dtime) Then Return ""
            dt = CDate(dtime)

        End If

        ' HH gives a 24-hour result, whichever clock the parsed string used.
        Return Format(dt, "MM/dd/yyyy HH:mm:ss")

    End Function

    'retourne au format FR
    Public Function DATE_UKToFR2(ByVal d As String) As String
        ' Converts month-first to day-first. On a month-first system d goes straight to CDate;
        ' otherwise the 12-hour parts are turned to 24-hour before rebuilding, so "12/25/2003 6:30
        ' PM" yields "25/12/2003 18:30:00".
        Dim sD() As String = Me.DATE_UKToArray(d)
        If sD Is Nothing Then Return ""
        Dim dt As Date

        If Me.sDTFN = "UK" Then
            If Not IsDate(d) Then Return ""
            dt = CDate(d)
        Else
            Dim H, M As Integer

            Try
                H = CInt(sD(3))
                M = CInt(sD(4))
            Catch ex As Exception : Return ""
            End Try


            ' sD(6) is "AM" also when the input has no marker: only a written AM turns 12 into 0.
            If sD(6) = "AM" Then
                If H = 12 And d.IndexOf("AM") > 0 Then
                    H = 0
                End If
            Else
                ' PM adds 12 only to hours 1 to 11, so 12 PM stays 12.
                If H >= 1 And H <= 11 Then
                    H = 12 + H
                End If
            End If

            Dim uH As String = "00" & H
            uH = uH.Substring(uH.Length - 2)
            Dim dtime As String = sD(0) & "/" & sD(1) & "/" & sD(2) & " " & uH & ":" & sD(4) & ":" & sD(5)

            If Not IsDate(dtime) Then Return ""
            dt = CDate(dtime)

        End If

        Return Format(dt, "dd/MM/yyyy HH:mm:ss")


    End Function


    ''' <summary>
    ''' Same checks as DATE_FRToUK2, but the rebuilt month-first string keeps the 24-hour time, e.g.
    ''' "12/25/2003 18:30:00", leaving the system parser to accept hours above 12.
    ''' </summary>
    Public Function DATE_FRToUK(ByVal d As String) As String
        Dim sD() As String = Me.DATE_FRToArray(d)
        If sD Is Nothing Then Return ""
        Dim dt As Date

        If Me.sDTFN = "FR" Then
            If Not IsDate(d) Then Return ""
            dt = CDate(d)
        Else
            ' conversion en format systeme puis reconversion en format MDY non AM/PM
            Dim dtime As String = sD(1) & "/" & sD(0) & "/" & sD(2) & " " & sD(3) & ":" & sD(4) & ":" & sD(5)
            If Not IsDate(dtime) Then Return ""
            dt = CDate(dtime)
        End If

        Return Format(dt, "MM/dd/yyyy HH:mm:ss")


    End Function

    'retourne au format FR
    Public Function DATE_UKToFR(ByVal d As String) As String
        ' On a day-first system the parts are rebuilt day-first with the hour as written;
        ' appending the written marker lets CDate itself turn "06:30:00 PM" into 18:30.
        Dim sD() As String = Me.DATE_UKToArray(d)
        If sD Is Nothing Then Return ""
        Dim dt As Date

        If Me.sDTFN = "UK" Then
            If Not IsDate(d) Then Return ""
            dt = CDate(d)
        Else
            'conversion en format systeme (marqueur AM/PM gardé s'il est écrit) puis reconversion en format FR non AM/PM
            Dim dtime As String = sD(0) & "/" & sD(1) & "/" & sD(2) & " " & sD(3) & ":" & sD(4) & ":" & sD(5)
            If d.IndexOf(sD(6)) > 0 Then dtime &= " " & sD(6)
            If Not IsDate(dtime) Then Return ""
            dt = CDate(dtime)
        End If

        Return Format(dt, "dd/MM/yyyy HH:mm:ss")

    End Function


    ''' <summary>
    ''' Both format a Date value directly, with no culture check; only the order of day and month
    ''' differs.
    ''' </summary>
    Public Function DATE_SYSToUK(ByVal d As Date) As String
        Return Format(d, "MM/dd/yyyy HH:mm:ss")
    End Function
    Public Function DATE_SYSToFR(ByVal d As Date) As String
        Return Format(d, "dd/MM/yyyy HH:mm:ss")

    End Function

    ''' <summary>
    ''' Parses d with the system culture and keeps the result only when its day and month equal the
    ''' first and second slash fields. On a month-first system "05/03/2003 10:00" parses as the 3rd
    ''' of May, fails the check and gives Date.MinValue, while "05/05/2003 10:00" passes.
    ''' </summary>
    Public Function MakeFRToDate(ByVal d As String) As Date

        Dim anneeTrav As String   'yyyy
        Dim moisTrav As String    'mm
        Dim jourTrav As String    'dd
        Dim HeureTrav As String      'hh
        Dim MinuteTrav As String     'nn
        Dim secondeTrav As String      'ss
        Dim UniteTrav As String

        Dim sD() As String = Split(d, "/")
        ' Returning Nothing from a Date function yields the default Date, Date.MinValue, so every
        ' failure here gives the same value.
        If sD.Length < 3 Then Return Nothing

        ' With no space, IndexOf gives -1 and the whole year field is taken; it has no colon, so a
        ' date without a time is rejected just below.
        Dim sT As String = Trim(sD(2).Substring(sD(2).IndexOf(" ") + 1))
        Dim sTime() As String = Split(sT, ":")

        If sTime.Length < 2 Then Return Nothing

        If sTime.Length = 2 Then

            If sTime(1).IndexOf("PM") > 0 Then
                UniteTrav = "PM"
            ElseIf sTime(1).IndexOf("AM") > 0 Then
                UniteTrav = "AM"
            End If

            If UniteTrav <> "" Then sTime(1) = sTime(1).Replace(UniteTrav, "").Trim

        Else
            If sTime(2).IndexOf("PM") > 0 Then
                UniteTrav = "PM"
            ElseIf sTime(2).IndexOf("AM") > 0 Then
                UniteTrav = "AM"
            End If
            If UniteTrav <> "" Then sTime(2) = sTime(2).Replace(UniteTrav, "").Trim
        End If
        sT = Nothing


        If Not IsDate(d) Then Return Date.MinValue
        Dim dDate As Date = CDate(d)

        Try
            ' A non-numeric day or month field makes CInt throw, which the Catch also turns into
            ' Date.MinValue.
            If CInt(sD(0)) = dDate.Day And CInt(sD(1)) = dDate.Month Then
                Return dDate
            Else
                Return Date.MinValue
            End If

        Catch ex As Exception
            Return Date.MinValue
        End Try

    End Function

End Class
