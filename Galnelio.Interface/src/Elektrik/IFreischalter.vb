' Isolator article. It gives min/max cable cross-sections in mm² for input and output, one DC
' connector type and the number of inputs.
Namespace Elektrik
    Public Interface IFreischalter
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property minEingangsquerschnitt_qmm As Double
        Property maxEingangsquerschnitt_qmm As Double
        Property minAusgangsquerschnitt_qmm As Double
        Property maxAusgangsquerschnitt_qmm As Double
        Property DCAnschluss As Galnelio.Typ.Anschluss
        Property AnzahlEingaenge As Integer

    End Interface
End Namespace
