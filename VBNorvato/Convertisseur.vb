''' <summary>
''' Converts lengths, volumes and temperatures between units. Length and volume multiply by the
''' source unit's factor and divide by the destination unit's factor, reading the factors from comma
''' lists by enum value. Temperature picks a formula from the pair of units and returns v unchanged
''' when both units are the same.
''' </summary>
Public Class Convertisseur

    ''' <summary>
    ''' Factors in enum order relative to mm, so Metre(2, km, m) = 2 × 1000000 / 1000 = 2000.
    ''' </summary>
    Private Const longueurRapport As String = "1000000,100000,10000,1000,100,10,1"
    ''' <summary>
    ''' Factors for m3, l, dl, cl and ml; VOL(1.5, l, cl) = 1.5 × 1000 / 10 = 150.
    ''' </summary>
    Private Const volumeRapport As String = "1000000,1000,100,10,1"

    Enum longueur As Integer
        km        'x 1 000 000
        hm        'x 100 000 
        dam       'x 10 000
        m         'x 1 000
        dm        'x 100
        cm        'x 10
        mm        'x 1
    End Enum

    Enum volume As Integer
        m3
        l
        dl
        cl
        ml
    End Enum
    Enum Temperature As Integer
        Celcius
        Farenheit
        Kelvin
    End Enum

    ''' <summary>
    ''' The enum value indexes the factor list, so a value outside 0 to 4 lies past its end and
    ''' throws.
    ''' </summary>
    Public Function VOL(ByVal v As Double, ByVal UniteSource As volume, ByVal UniteDestination As volume) As Double
        Dim rapports() As String = Split(volumeRapport, ",")
        Return v * CDbl(rapports(UniteSource)) / CDbl(rapports(UniteDestination))
    End Function


    Public Function Metre(ByVal v As Double, ByVal UniteSource As longueur, ByVal UniteDestination As longueur) As Double

        Dim rapports() As String = Split(longueurRapport, ",")
        Return v * CDbl(rapports(UniteSource)) / CDbl(rapports(UniteDestination))
    End Function

    Public Function DegreeTemperature(ByVal v As Double, ByVal UniteSource As Temperature, ByVal UniteDestination As Temperature) As Double
        Select Case UniteSource
            Case Temperature.Celcius
                If UniteDestination = Temperature.Farenheit Then
                    Return 1.8 * v + 32
                ElseIf UniteDestination = Temperature.Kelvin Then
                    Return v + 273.16
                Else
                    Return v
                End If
            Case Temperature.Farenheit
                If UniteDestination = Temperature.Celcius Then
                    ' Computes 5/9 × v − 160/9, so 212 gives 100.
                    Return 0.5555555555555556 * v - 17.77777777777778
                ElseIf UniteDestination = Temperature.Kelvin Then
                    Return 0.5555555555555556 * v - 17.77777777777778 + 273.16
                Else
                    Return v
                End If
            Case Temperature.Kelvin
                If UniteDestination = Temperature.Celcius Then
                    Return v - 273.16
                ElseIf UniteDestination = Temperature.Farenheit Then
                    Return (v - 273.16) * 1.8 + 32
                Else
                    Return v
                End If
            Case Else
                Return v
        End Select
    End Function
End Class
