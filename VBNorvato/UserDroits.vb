''' <summary>
''' Holds rights as a string with one character per right index, where "0" means not granted, 255
''' long by default. Constructors build it from a string, padded on the right with "0" or cut to
''' length, or from an integer whose binary digits are written least significant first. DonneDroit,
''' RetireDroit and TesteDroit then set, clear and test single positions, ignoring indexes at or
''' beyond the string's length.
''' </summary>
Public Class UserDroits
    Protected Const nbDroits As Integer = 255
    Protected Droit As String
    Public LenDroit As Integer
    Public Sub New()
        MyBase.New()
        LenDroit = nbDroits
        Droit = New String("0"c, LenDroit)
    End Sub

    Public Sub New(ByVal d As String)
        Me.New()
        ' Pads with the default zeros or truncates: "101" becomes "101" followed by 252 zeros.
        If d.Length < LenDroit Then
            Droit = d & Droit.Substring(d.Length)
        Else
            Droit = d.Substring(0, LenDroit)
        End If

    End Sub

    Public Sub New(ByVal d As String, ByVal l As Integer)
        MyBase.New()

        ' Same as the string constructor, with a caller-chosen length in place of 255.
        LenDroit = l
        Droit = New String("0"c, LenDroit)
        If d.Length < LenDroit Then
            Droit = d & Droit.Substring(d.Length)
        Else
            Droit = d.Substring(0, LenDroit)
        End If

    End Sub

    Public Sub New(ByVal d As Integer)
        Me.New()

        Dim i As Integer
        Dim h As String
        Dim hb As String
        Dim hd As String

        ' Each hex digit expands to four bits, then the whole string is reversed so index 0 is bit
        ' 0: 5 gives "0101", reversed to "1010", granting rights 0 and 2.
        h = Hex(d)
        hb = ""

        'faire l'asoc des formats
        For i = 0 To h.Length - 1
            hb = hb & HexaVersBit(h.Substring(i, 1))
        Next
        hd = ""

        'faire l'asoc des formats
        For i = 0 To hb.Length - 1
            hd = hb.Substring(i, 1) & hd
        Next
        If hd.Length < LenDroit Then
            Droit = hd & Droit.Substring(hd.Length)
        Else
            Droit = hd.Substring(0, LenDroit)
        End If
    End Sub

    Public Sub New(ByVal d As Integer, ByVal l As Integer)
        MyBase.New()

        LenDroit = l
        Droit = New String("0"c, LenDroit)

        Dim i As Integer
        Dim h As String
        Dim hb As String
        Dim hd As String

        h = Hex(d)
        hb = ""

        'faire l'asoc des formats
        For i = 0 To h.Length - 1
            hb = hb & HexaVersBit(h.Substring(i, 1))
        Next
        hd = ""

        'faire l'asoc des formats
        For i = 0 To hb.Length - 1
            hd = hb.Substring(i, 1) & hd
        Next
        If hd.Length < LenDroit Then
            Droit = hd & Droit.Substring(hd.Length)
        Else
            Droit = hd.Substring(0, LenDroit)
        End If
    End Sub

    Protected Function HexaVersBit(ByVal h As String) As String
        Select Case h
            Case "0"
                Return "0000"
            Case "1"
                Return "0001"
            Case "2"
                Return "0010"
            Case "3"
                Return "0011"
            Case "4"
                Return "0100"
            Case "5"
                Return "0101"
            Case "6"
                Return "0110"
            Case "7"
                Return "0111"
            Case "8"
                Return "1000"

            Case "9"
                Return "1001"
            Case "A"
                Return "1010"
            Case "B"
                Return "1011"
            Case "C"
                Return "1100"
            Case "D"
                Return "1101"
            Case "E"
                Return "1110"
            Case "F"
                Return "1111"

            Case Else
                Return "0000"
        End Select
    End Function
    ''' <summary>
    ''' Writes the first character of v at position d and returns the whole string.
    ''' </summary>
    Public Function DonneDroit(ByVal d As Integer, Optional ByVal v As String = "1") As String
        If v.Length > 1 Then v = v.Substring(0, 1)

        If d < Droit.Length Then Droit = Droit.Substring(0, d) & v & Droit.Substring(d + 1)
        Return Droit
    End Function

    Public Function RetireDroit(ByVal d As Integer) As String
        If d < Droit.Length Then Droit = Droit.Substring(0, d) & "0" & Droit.Substring(d + 1)
        Return Droit
    End Function

    Public Function TesteDroit(ByVal d As Integer) As Boolean
        If d < Droit.Length Then
            ' CompareTo gives a nonzero number for any character other than "0", which the If
            ' turns into True, so any such character counts as granted.
            If Droit.Substring(d, 1).CompareTo("0") Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The raw string can be passed back to the string constructor to rebuild the same rights.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Droit
    End Function
End Class
