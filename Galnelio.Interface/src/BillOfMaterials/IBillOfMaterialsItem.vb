' One bill-of-materials line. It holds an article with a Decimal quantity and packaging unit, and
' is tagged with a DachID and a Position.
Imports Galnelio.Interface.Artikel
Imports Galnelio.Interface.Object

Namespace BillOfMaterials
    Public Interface IBillOfMaterialsItem
        Inherits IObject

        Property Artikel() As IArtikel
        Property Anzahl() As Decimal
        Property VerpackungsEinheit() As Decimal
        Property DachID As Integer
        Property Position As Integer

    End Interface
End Namespace
