' Site data for load assumptions. It holds terrain category and snow and wind load zones as
' integers, plus altitude, coast distance and latitude as Decimal and the istNordDeutscheTiefebene
' flag.
Imports Galnelio.Typ.Statik

Namespace Statik
    Public Interface IStandort
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IStandort)

        Property GelaendeKategorie() As Integer
        Property SchneelastZone() As Integer
        Property WindlastZone() As Integer

        Property HNN_m() As Decimal
        Property Kuestenabstand_km() As Decimal

        Property Breitengrad_Grad() As Decimal

        Property istNordDeutscheTiefebene() As Boolean
        Function toString() As String
        Function getAssemblyQualifiedName() As String

    End Interface
End Namespace
