' Declares three enumeration members numbered explicitly 0 to 2; Sparren is the default.
Namespace Statik
Public Enum Dachkonstruktion
    Sparren = 0
    Pfetten = 1
    Beton = 2

End Enum
End Namespace
