Imports System.Xml.Serialization
Imports System.Drawing


Namespace Elektrik
    ''' <summary>
    ''' The points are Single-precision PointF, while the voltage is Decimal, so convert before
    ''' comparing them.
    ''' </summary>
    Public Interface IWechselrichterWirkungsgradkurve
        Inherits IXmlSerializable

        ''' <summary>
        ''' Die Eingangsspannung, zu welcher, der Anlagenspezifische Wirkungsgrad besteht
        ''' </summary>
        ''' <remarks></remarks>
        Property Eingangsspannung_V As Decimal

        ''' <summary>
        ''' Kurve auf Punktebasis
        ''' </summary>
        ''' <remarks>Abszisse = Wirkungsgrad, Ordinate = WR-Leistung</remarks>
        Property arrPunkte As PointF()

        Function gettyp() As Type


    End Interface
End Namespace
