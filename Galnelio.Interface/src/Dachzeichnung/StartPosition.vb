Namespace Global.Galnelio.Dachzeichnung.Typ
    ''' <summary>
    ''' Ecke des Bereichs, an der die Modulverlegung beginnt (addModuleParameter.StartPosition).
    ''' Ein nicht gesetztes Feld ist 0, also die untere linke Ecke.
    ''' </summary>
    Public Enum StartPosition
        UntenLinks = 0
        UntenRechts = 1
        ObenLinks = 2
        ObenRechts = 3
    End Enum
End Namespace
