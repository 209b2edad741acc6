' Drawing view of a PV module. It adds width, length, cell material and cell technology to
' IArtikel, with a typed Clone.
Imports Galnelio.Typ

Namespace Zeichnung
    Public Interface IPVModul
        Inherits Galnelio.Interface.Object.ICloneable(Of IPVModul)
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property Breite_mm As Decimal

        Property Laenge_mm As Decimal

        Property Zellenmaterial As Zellenmaterial

        Property Zelltechnologie As Zellen

    End Interface
End Namespace
