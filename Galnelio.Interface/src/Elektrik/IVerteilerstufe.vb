' Distributor stage article, described only by its input and output terminal counts.
Imports Galnelio.Typ
Namespace Elektrik
    Public Interface IVerteilerstufe
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property EingangAnzahlKlemmen As Integer
        Property AusgangAnzahlKlemmen As Integer

    End Interface

End Namespace
