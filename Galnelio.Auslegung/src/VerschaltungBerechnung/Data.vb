' Holds the per-tracker check results: Ergebnis keeps one Data list per quantity, and each Data
' pairs a value with a status that starts as OK.
Namespace VerschaltungBerechnung
Public Class Data
    Public Property Wert As Double
    Public Property Status As Status = Status.OK

End Class

Public Class Ergebnis
    Public Property MPPSpannungBeiTemp1 As New List(Of Data)
    Public Property MPPSpannungBeiTemp2 As New List(Of Data)
    Public Property MPPSpannungBeiTemp3 As New List(Of Data)
    Public Property LeerlaufSpannung As New List(Of Data)
    Public Property Strom As New List(Of Data)
End Class

End Namespace
