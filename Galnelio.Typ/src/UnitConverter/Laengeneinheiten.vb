' Sets up a length converter by registering separators, then Meter with value 1.
Namespace UnitConverter
Public Class Laengeneinheiten
    Inherits UnitConverter
    Public Sub New()
        MyBase.New()
        addSeperatorToDictionary()
        addUnitToDictionary(Length.Meter, 1)
    End Sub
End Class
End Namespace
