' Base contract for catalogue articles. It adds an article number, a manufacturer, a read-only
' type text and a unit to the XML and copy members of IObject.
Imports Galnelio.Typ

Namespace Artikel
    Public Interface IArtikel
        Inherits Galnelio.Interface.Object.IObject

        Property Artikelnummer As String
        Property Hersteller As String
        ReadOnly Property Typ As String
        Property Einheit As Unit

        <Obsolete("Der Typ kann von jeder Instanz bestimmt werden")>
        Function gettyp() As System.Type

    End Interface
End Namespace
