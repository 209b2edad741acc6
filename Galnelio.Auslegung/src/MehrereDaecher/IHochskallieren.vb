' Declares a contract with a computing step, Berechne, and a function, Ergebnis, that returns a
' Kombination.DataList.
Option Strict On
Option Explicit On 
Option Infer Off

Namespace MehrereDaecher
Public Interface IHochskallieren
    Sub Berechne()
    Function Ergebnis() As Kombination.DataList
End Interface
End Namespace
