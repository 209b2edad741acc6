' String coupling cable article. It gives node spacing and extra plus and minus lengths in cm, a
' cross-section in mm² and one connector type, all as Decimal.
Namespace Elektrik
    Public Interface IStrangkoppelleitung
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property Knotenabstand_cm As Decimal
        Property LaengePlus_cm As Decimal
        Property LaengeMinus_cm As Decimal

        Property Querschnitt_qmm As Decimal
        Property Anschluss As Galnelio.Typ.Anschluss


    End Interface

End Namespace
