' Declares three enumeration members whose explicit values 0 to 2 stay fixed if reordered.
Namespace Statik
Public Enum Dachtyp
    Satteldach = 0
    Pultdach = 1
    Flachdach = 2
End Enum
End Namespace
