' Holds the input for a calculation: a Verschaltung plus four temperatures that default to 70, 25,
' -10 and -10.
Namespace VerschaltungBerechnung
Public Class Parameter
    ''' <summary>
    ''' Has no default value, so it stays Nothing until a caller assigns it.
    ''' </summary>
    Public Property Verschaltung As Verschaltung
    Public Property TemperaturFuerMppSpannung1 As Double = 70
    Public Property TemperaturFuerMppSpannung2 As Double = 25
    Public Property TemperaturFuerMppSpannung3 As Double = -10
    Public Property TemperaturFuerLeerLaufSpannung As Double = -10
End Class
End Namespace
