' Holds article descriptions, with one property for each of seven cultures, and getArtikelText,
' which returns a single string. The interface lists IXmlSerializable directly, although IObject
' already inherits it.
Namespace Artikel
    Public Interface IArtikelText
        Inherits Xml.Serialization.IXmlSerializable
        Inherits Galnelio.Interface.Object.IObject

        Property Beschreibung_de_DE As String
        Property Beschreibung_en_GB As String
        Property Beschreibung_es_ES As String
        Property Beschreibung_fr_FR As String
        Property Beschreibung_it_IT As String
        Property Beschreibung_tr_TR As String
        Property Beschreibung_pl_PL As String

        Function getArtikelText() As String

    End Interface
End Namespace
