' Declares two contracts. IVerkabelungStrecke is cloneable and XML-serialisable, and adds Copy and
' Create, both typed to itself. IStrecke is a cable run with a single length in metres, connector,
' plug, run type, cable and DachID.
Imports Galnelio.Typ

Namespace Elektrik
    Public Interface IVerkabelungStrecke
        Inherits ICloneable

        Inherits Xml.Serialization.IXmlSerializable
        Function Copy() As IVerkabelungStrecke
        Function Create() As IVerkabelungStrecke


    End Interface


    Public Interface IStrecke
        Inherits Galnelio.Interface.Object.IObject

        Property EinfacheLaenge_m() As Double
        Property Anschluss() As Anschluss
        Property Stecker() As Stecker
        Property StreckenTyp() As Strecke

        Property Kabel As IKabel

        ''' <summary>
        ''' Das Dach (Teilgenerator), zu dem die Strecke gehoert.
        ''' </summary>
        Property DachID As Integer


        Function gettyp() As Type

    End Interface

End Namespace
