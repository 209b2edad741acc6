' Ballast entry for static calculations. It holds a category, a total in kg and four values
' distributed left, right, top and bottom, plus a marking colour and extra text. It is cloneable,
' XML-serialisable and equatable.
Imports Galnelio.Typ.Statik

Namespace Statik
    Public Interface IBallastierung
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IBallastierung)

        Property Kategorie As Integer
        Property Ballast_kg As Double
        Property Ballast_Verteilt_Links_kg As Double
        Property Ballast_Verteilt_Rechts_kg As Double
        Property Ballast_Verteilt_Oben_kg As Double
        Property Ballast_Verteilt_Unten_kg As Double
        Property KennzeichnungsFarbe As System.Drawing.Color
        Property Zusatz As String
        ReadOnly Property ContextmenuAnzeigen As Boolean
    End Interface
End Namespace
