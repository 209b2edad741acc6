Imports Galnelio.Interface.Statik
Imports Galnelio.Typ.Statik
Namespace Statik
    Public Interface IDach
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IDach)

        ''' <summary>
        ''' Roof sizes are in metres, but DachbalkenAbstand_mm below is Double millimetres: 800 mm
        ''' is 0.8 m.
        ''' </summary>
        Property Laenge_m As Decimal
        Property Breite_m As Decimal

        Property Einflussflaeche_m2 As Decimal
        Property GOK_m As Decimal
        Property Neigung_Grad As Decimal

        Function toString() As String
        Function getAssemblyQualifiedName() As String


        ''' <summary>
        ''' This uses Galnelio.Typ.Statik.Dachkonstruktion, while the mounting checks in
        ''' IGestellsystem take Galnelio.Typ.Dachkonstruktion, which has a different full name.
        ''' </summary>
        Property Konstruktionstyp As Galnelio.Typ.Statik.Dachkonstruktion

        ''' <summary>
        ''' Abstand der Dachbalken in Milimetern
        ''' </summary>
        ''' <remarks></remarks>
        Property DachbalkenAbstand_mm As Double

        Property AttikaHoehe_m As Decimal

        Property Gradzahl_Grad As Decimal

        ''' <summary>
        ''' Gibt den Typ der Traufe wie Attika, Hoch, Überstand als Enumberation bekannt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property TraufbereichTyp() As TraufbereichTyp

        ''' <summary>
        ''' Gibt den Dach-/Montageort als Enumberation bekannt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Dachtyp() As Dachtyp


    End Interface
End Namespace
