' Minimal inverter identity: read-only article number, manufacturer and designation, and
' XML-serialisable.
Imports System.Xml.Serialization

Namespace Strangverschaltung
    Public Interface IWechselrichter
        Inherits IXmlSerializable

        ReadOnly Property Artikelnummer As String
        ReadOnly Property Hersteller As String
        ReadOnly Property Bezeichnung As String

    End Interface
End Namespace
