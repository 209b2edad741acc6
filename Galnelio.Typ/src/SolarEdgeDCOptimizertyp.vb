''' <summary>
''' Bauart eines DC-Optimierers: fuer ein Modul oder fuer zwei Module in Reihe.
''' </summary>
Public Enum SolarEdgeDCOptimizertyp
    Unbekannt = 0
    Einzelmodul = 1
    Doppelmodul = 2
End Enum
