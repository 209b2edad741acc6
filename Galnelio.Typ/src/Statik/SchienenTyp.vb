' Declares three enumeration members with explicit values 0–2, so an uninitialized field reads
' Grundprofil.
Namespace Statik
Public Enum SchienenTyp
    Grundprofil = 0
    Einlegeprofil = 1
    Mittelprofil = 2
End Enum
End Namespace
