' Connector article with a DC connection and a socket/plug type. Its cross-section range is
' Single, not Double as in IFreischalter.
Namespace Elektrik
    Public Interface IVerbindung
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property DCAnschluss As Galnelio.Typ.Anschluss
        Property BuchseStecker As Galnelio.Typ.Stecker

        Property minQuerschnitt_qmm As Single
        Property maxQuerschnitt_qmm As Single
    End Interface
End Namespace
