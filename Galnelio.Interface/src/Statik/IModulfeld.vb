Imports Galnelio.Dachzeichnung.Typ

Namespace Statik
    Public Interface IModulfeld
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IModulfeld)

        Property Flaeche_m2 As Double
        ''' <summary>
        ''' These counts are typed Double and so can hold non-whole values; round them before using
        ''' them as counts.
        ''' </summary>
        Property AnzahlModule As Double

        Function getGesamtSchienenlaenge() As Double

        ''' <summary>
        '''Die Höhe des Moduls zzgl. Arretiersystem, es gibt aber auch Arretiersysteme mit keiner Anlagenhöhe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property AnlagenHoehe As Double

        Property AnlagenBreite As Double

        Property AnzahlReihen As Double
        Property AnzahlModuleProReihe As Double

    End Interface
End Namespace
