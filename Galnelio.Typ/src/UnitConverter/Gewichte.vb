' Sets up a weight converter by registering separators, then Kilogramm with value 1.
Namespace UnitConverter
Public Class Gewichte
    Inherits UnitConverter
    Public Sub New()
        MyBase.New()
        addSeperatorToDictionary()
        addUnitToDictionary(Weight.Kilogramm, 1)
    End Sub
End Class
End Namespace
