' Defines result status values starting at 1, so a default value of 0 matches neither member.
Option Strict On
Option Explicit On 
Option Infer Off

Namespace VerschaltungBerechnung
Public Enum Status As Integer
    OK = 1
    FEHLER = 2
End Enum
End Namespace
