''' <summary>
''' Richtung, in die an ein Modulfeld angebaut wird (IGestellsystem.addModul).
''' </summary>
Public Enum Richtung
    Oben = 0
    Unten = 1
    Links = 2
    Rechts = 3
End Enum
