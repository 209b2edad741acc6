' Declares four enumeration members numbered 0 to 3; scharfkantig is the zero default.
Namespace Statik
Public Enum TraufbereichTyp
    scharfkantig = 0
    mitAttika = 1
    abgerundet = 2
    abgeschraegt = 3
End Enum
End Namespace
