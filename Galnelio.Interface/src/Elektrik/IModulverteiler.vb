' Module distributor article. It gives input and output cross-section ranges in mm², the number of
' inputs, one DC connector type and a StrangSicherung flag.
Namespace Elektrik
    Public Interface IModulverteiler
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel
        Property minQuerschnittEingang_qmm As Double
        Property maxQuerschnittEingang_qmm As Double

        Property AnzahlEingaenge As Integer

        Property minQuerschnittAusgang_qmm As Double
        Property maxQuerschnittAusgang_qmm As Double

        Property DCAnschluss As Galnelio.Typ.Anschluss
        Property StrangSicherung As Boolean
    End Interface
End Namespace
