Imports Galnelio.Typ.Statik
Namespace Statik
    Public Interface IDachbefestigung
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IDachbefestigung)

        ''' <summary>
        ''' Muss als Gleichgestellt gelten
        ''' </summary>
        ''' <remarks></remarks>
        Property istEinSet As Boolean

        ''' <summary>
        ''' Gibt die Bezeichnung des Befestigungsmittels ausschließlich als &lt;Attri&gt; = &lt;Wert&gt; zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property toString() As String


        Property Gewicht_kg As Double

        Property MaximaleNeigung_Grad As Double

        ''' <summary>
        ''' These checks let callers branch on the kind of fixing without casting to IHaken or
        ''' IStockSchraube.
        ''' </summary>
        Function istHaken() As Boolean

        Function istPlatte() As Boolean

        Function istStockSchraube() As Boolean
        Function istKlemme() As Boolean


    End Interface
End Namespace
