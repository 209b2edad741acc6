''' <summary>
''' Tragkonstruktion eines Daches, gegen die ein Gestellsystem geprueft wird (IGestellsystem).
''' Die Statik fuehrt mit Statik.Dachkonstruktion eine eigene Aufzaehlung derselben Werte.
''' </summary>
Public Enum Dachkonstruktion
    Sparren = 0
    Pfetten = 1
    Beton = 2
End Enum
