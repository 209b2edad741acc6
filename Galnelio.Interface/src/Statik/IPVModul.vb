Namespace Statik
    ''' <summary>
    ''' Same interface name as the electrical and drawing IPVModul in other namespaces, so qualify
    ''' it when more than one is imported.
    ''' </summary>
    Public Interface IPVModul
        Inherits Galnelio.Interface.Object.ICloneable(Of IPVModul)
        Inherits Xml.Serialization.IXmlSerializable

        Property Laenge_mm As Decimal
        Property Breite_mm As Decimal
        Property Dicke_mm As Decimal

        Property ModulRahmen As Galnelio.Typ.PVModulrahmen

        Property Neigung_Grad As Decimal
        Property istHochkantMontage As Boolean

        Property Gewicht_Kg As Decimal
        ''' <summary>
        ''' Maximum load is in whole newtons, while weight is in Decimal kilograms: 20 kg weighs
        ''' about 196 N.
        ''' </summary>
        Property MaximaleLast_N As Integer

        Function toString() As String
        Function getAssemblyQualifiedName() As String

    End Interface
End Namespace
