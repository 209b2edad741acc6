' Cable article, described by core count, nominal cross-section in mm² and conductor material.
Namespace Elektrik
    Public Interface IKabel
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property AdernAnzahl As Integer
        Property Nennquerschnitt_mm2 As Double
        Property KabelMaterial As Galnelio.Typ.Kabelmaterial

    End Interface
End Namespace
