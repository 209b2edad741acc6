' Represents one inverter entry in an AC connection plan. It holds the inverter object, a roof
' name, a sub-distribution number and three phase flags, on top of the cable data inherited from
' the base item. It writes all of this to XML and reads it back, recreating the inverter's
' concrete type from a type-name attribute. It supports value comparison and copying. From the
' inverter's nominal power it computes the per-phase current, which feeds the fuse and minimum
' cable cross-section calculations.
Imports Galnelio.Auslegung.ACAnschlussPlan.Constants

Imports Galnelio.Typ
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Artikel

Imports System.Xml
Imports System.Xml.Serialization

Namespace ACAnschlussPlan
Public Class ItemWechselrichter
    Inherits Item

#Region "Member"
    ''' <summary>
    ''' Serialized with its assembly-qualified type name so ReadXml can rebuild the same concrete
    ''' class; the object must also implement IXmlSerializable, or the cast in WriteXml throws.
    ''' </summary>
    Private m_Wechselrichter As IWechselrichter

    Private m_Dachname As String
    Private m_Unterverteilung As Integer

    ''' <summary>
    ''' Phases the inverter is connected to; istAngeschlossen reports true if any one of them is
    ''' set.
    ''' </summary>
    Private m_AnPhase1 As Boolean
    Private m_AnPhase2 As Boolean
    Private m_AnPhase3 As Boolean
#End Region

#Region "De- / Serialisierung"
    Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads child elements in any order until the end tag matching the start element's name; an
    ''' empty element is consumed and leaves all fields unchanged.
    ''' </summary>
    Public Overrides Sub ReadXml(reader As System.Xml.XmlReader)
        Dim l_StartNodeName As String
        Dim l_TTypName As String
        Dim l_Node As String
        Dim l_Type As System.Type

        If (reader.IsEmptyElement) Then
            reader.ReadElementString()
            Return
        End If

        l_StartNodeName = reader.LocalName
        reader.ReadStartElement(l_StartNodeName)

        ' Base-item data sits in its own child element and is handed to MyBase.ReadXml, so the
        ' writer's order need not be kept.
        Do While (reader.LocalName <> l_StartNodeName OrElse reader.NodeType <> XmlNodeType.EndElement)
            If (reader.NodeType = XmlNodeType.Element) Then
                l_Node = reader.LocalName
                Select Case (l_Node)
                    Case c_Item
                        MyBase.ReadXml(reader)
                    Case c_ItemWR
                        ' The type is accepted only if it is a concrete class implementing both
                        ' the inverter interface and IXmlSerializable. Otherwise the whole subtree
                        ' is skipped and m_Wechselrichter keeps its previous value.
                        l_TTypName = reader.GetAttribute(c_TTyp)
                        l_Type = System.Type.GetType(l_TTypName)
                        If (l_Type IsNot Nothing AndAlso l_Type.IsClass AndAlso Not l_Type.IsAbstract _
                            AndAlso GetType(IWechselrichter).IsAssignableFrom(l_Type) _
                            AndAlso GetType(IXmlSerializable).IsAssignableFrom(l_Type)) Then
                            ' CreateInstance with no arguments needs a public parameterless
                            ' constructor on the inverter type.
                            m_Wechselrichter = CType(l_Type.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), IWechselrichter)
                            CType(m_Wechselrichter, IXmlSerializable).ReadXml(reader)
                        Else
                            reader.Skip()
                        End If
                    Case c_ItemWR_Dachname
                        m_Dachname = reader.ReadElementString
                    Case c_ItemWR_Unterverteilung
                        ' XmlConvert parses culture-independently and throws on text that is not a
                        ' valid integer or boolean.
                        m_Unterverteilung = XmlConvert.ToInt32(reader.ReadElementString)
                    Case c_ItemWR_AnPhase1
                        m_AnPhase1 = XmlConvert.ToBoolean(reader.ReadElementString)
                    Case c_ItemWR_AnPhase2
                        m_AnPhase2 = XmlConvert.ToBoolean(reader.ReadElementString)
                    Case c_ItemWR_AnPhase3
                        m_AnPhase3 = XmlConvert.ToBoolean(reader.ReadElementString)
                    Case Else
                        ' Unknown elements are read as text and discarded so the loop keeps
                        ' moving.
                        reader.ReadElementString()
                End Select
            Else
                ' Whitespace and other non-element nodes are stepped over; if the stream ends
                ' first, the method returns without reading the end tag.
                If (Not reader.Read) Then Return
            End If
        Loop

        reader.ReadEndElement()
    End Sub

    Public Overrides Sub WriteXml(writer As System.Xml.XmlWriter)
        ' Base data is written first, then the inverter element, which is present only when an
        ' inverter is set, then the scalar fields.
        MyBase.WriteXml(writer)

        If (m_Wechselrichter IsNot Nothing) Then
            writer.WriteStartElement(c_ItemWR)
            writer.WriteAttributeString(c_TTyp, m_Wechselrichter.GetType.AssemblyQualifiedName)
            CType(m_Wechselrichter, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        End If

        writer.WriteElementString(c_ItemWR_Dachname, m_Dachname)
        writer.WriteElementString(c_ItemWR_Unterverteilung, XmlConvert.ToString(m_Unterverteilung))
        writer.WriteElementString(c_ItemWR_AnPhase1, XmlConvert.ToString(m_AnPhase1))
        writer.WriteElementString(c_ItemWR_AnPhase2, XmlConvert.ToString(m_AnPhase2))
        writer.WriteElementString(c_ItemWR_AnPhase3, XmlConvert.ToString(m_AnPhase3))
    End Sub
#End Region

#Region "Declare COMR"
    Public Overloads Function Equals(ByVal obj As ItemWechselrichter) As Boolean
        Return Equals(Me, obj)
    End Function
    ''' <summary>
    ''' Value comparison: two Nothing values are equal. Inverters count as equal when both are
    ''' absent or share the same article number, regardless of object identity. The numeric cable
    ''' values are compared exactly, with no tolerance.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal objA As ItemWechselrichter, ByVal objB As ItemWechselrichter) As Boolean
        If (objA Is Nothing AndAlso objB Is Nothing) Then Return True
        If (objA IsNot Nothing AndAlso objB Is Nothing) Then Return False
        If (objA Is Nothing AndAlso objB IsNot Nothing) Then Return False

        If ((objA.Wechselrichter Is Nothing) <> (objB.Wechselrichter Is Nothing)) Then Return False
        If (objA.Wechselrichter IsNot Nothing AndAlso objA.Wechselrichter.Artikelnummer <> objB.Wechselrichter.Artikelnummer) Then Return False
        If (objA.ID <> objB.ID) Then Return False

        If (objA.Dachname <> objB.Dachname) Then Return False
        If (objA.Unterverteilung <> objB.Unterverteilung) Then Return False

        If (Not Typ.Kabelmaterial.Equals(objA.KabelMaterial, objB.KabelMaterial)) Then Return False
        If (Not Typ.KabelVerlegeart.Equals(objA.KabelVerlegeart, objB.KabelVerlegeart)) Then Return False

        If (objA.KabelLaenge_m <> objB.KabelLaenge_m) Then Return False
        If (objA.KabelQuerschnitt_qmm <> objB.KabelQuerschnitt_qmm) Then Return False
        If (objA.Spannungsabfall_prozent <> objB.Spannungsabfall_prozent) Then Return False

        If (objA.AnPhase1 <> objB.AnPhase1) Then Return False
        If (objA.AnPhase2 <> objB.AnPhase2) Then Return False
        If (objA.AnPhase3 <> objB.AnPhase3) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The new item gets the same inverter object as this one, so changes to that object are
    ''' visible through both items.
    ''' </summary>
    Public Overloads Function Copy() As ItemWechselrichter
        Dim l_Obj As ItemWechselrichter
        l_Obj = New ItemWechselrichter

        l_Obj.AnPhase1 = Me.AnPhase1
        l_Obj.AnPhase2 = Me.AnPhase2
        l_Obj.AnPhase3 = Me.AnPhase3

        l_Obj.KabelLaenge_m = Me.KabelLaenge_m
        l_Obj.KabelQuerschnitt_qmm = Me.KabelQuerschnitt_qmm
        l_Obj.Spannungsabfall_prozent = Me.Spannungsabfall_prozent

        l_Obj.Unterverteilung = Me.Unterverteilung

        l_Obj.Dachname = Me.Dachname
        l_Obj.ID = Me.ID

        l_Obj.Wechselrichter = Me.Wechselrichter

        l_Obj.KabelMaterial = Me.KabelMaterial
        l_Obj.KabelVerlegeart = Me.KabelVerlegeart
        Return l_Obj
    End Function

#End Region

#Region "Overload operators"
    ''' <summary>
    ''' Both operators route to the shared value comparison, so = compares content rather than
    ''' references and accepts Nothing on either side.
    ''' </summary>
    Public Shared Operator =(ByVal p_objA As ItemWechselrichter, ByVal p_objB As ItemWechselrichter) As Boolean
        Return Equals(p_objA, p_objB)
    End Operator
    Public Shared Operator <>(ByVal p_objA As ItemWechselrichter, ByVal p_objB As ItemWechselrichter) As Boolean
        Return Not Equals(p_objA, p_objB)
    End Operator
#End Region

    Public Property Wechselrichter() As IWechselrichter
        Get
            Return m_Wechselrichter
        End Get
        Set(ByVal value As IWechselrichter)
            m_Wechselrichter = value
        End Set
    End Property

    Public Property Dachname() As String
        Get
            Return m_Dachname
        End Get
        Set(ByVal value As String)
            m_Dachname = value
        End Set
    End Property
    Public Property Unterverteilung() As Integer
        Get
            Return m_Unterverteilung
        End Get
        Set(ByVal value As Integer)
            m_Unterverteilung = value
        End Set
    End Property
    Public Property AnPhase1() As Boolean
        Get
            Return m_AnPhase1
        End Get
        Set(ByVal value As Boolean)
            m_AnPhase1 = value
        End Set
    End Property
    Public Property AnPhase2() As Boolean
        Get
            Return m_AnPhase2
        End Get
        Set(ByVal value As Boolean)
            m_AnPhase2 = value
        End Set
    End Property
    Public Property AnPhase3() As Boolean
        Get
            Return m_AnPhase3
        End Get
        Set(ByVal value As Boolean)
            m_AnPhase3 = value
        End Set
    End Property

#Region "Berechnungen"
    Public Function istAngeschlossen() As Boolean
        Return AnPhase1 Or AnPhase2 Or AnPhase3
    End Function

    ''' <summary>
    ''' Nominal AC power split over the feed phases at 230 V; 6000 VA on 3 phases gives 2000 / 230 ≈
    ''' 8.70 A. Needs Wechselrichter to be set.
    ''' </summary>
    Public Function getWechselrichterACStromProPhase() As Double
        Return CDbl(Wechselrichter.PacNenn_VA / Wechselrichter.AnzahlEinspeisePhasen / 230)
    End Function

    ''' <summary>
    ''' Returns the first entry in the fuse step table that is at least the per-phase current, or 0
    ''' if the current exceeds every step. With steps 6, 10, 16, a current of 8.70 A yields 10.
    ''' </summary>
    Public Function getWechselrichterACSicherung() As Double
        Dim l_Ergebnis As Double
        Dim l_Ampere As Double = getWechselrichterACStromProPhase()
        Dim l_Sicherungen() As Decimal = Berechnung.Elektrik.Konstanten.c_Sicherungsstufen
        For i As Integer = 0 To l_Sicherungen.Length - 1
            l_Ergebnis = CDbl(l_Sicherungen(i))
            If (l_Ergebnis >= l_Ampere) Then Return l_Ergebnis
        Next
        Return 0
    End Function

    Public Function getMaximalerSpannungsAbfall_V() As Double
        ' The standard gives a percentage that depends on nominal power, and it is applied to 230
        ' V; 3 % becomes 0.03 × 230 = 6.9 V.
        Dim l_Ergebnis As Double = CDbl(Berechnung.Elektrik.NormVorgaben.getMaximaleSpannungsabfall_prozent(Wechselrichter.PacNenn_VA) / 100)
        Return (l_Ergebnis * 230.0)
    End Function

    ''' <summary>
    ''' Walks the cross-section steps in table order and returns the first one that keeps both the
    ''' voltage drop and the ampacity limit, or 0 if none does.
    ''' </summary>
    Public Function getMinimalerQueschnittAC_AbWR_qmm() As Double
        Dim l_Strom As Double = getWechselrichterACStromProPhase()

        Dim l_SpannungsabfallMax As Double = getMaximalerSpannungsAbfall_V()

        Dim l_Spannungsabfall As Double
        Dim l_Querschnitt As Double
        Dim l_Stufen() As Decimal = Berechnung.Elektrik.Konstanten.c_KabelQuerschnittStufen
        For i As Integer = 0 To l_Stufen.Length - 1
            l_Querschnitt = CDbl(l_Stufen(i))

            ' ΔU = 2·L·I / (A·κ), where the factor 2 covers the outgoing and return conductors.
            ' With L = 20 m, A = 2.5 mm², κ = 56 and I = 8.70 A: 40 / 140 × 8.70 ≈ 2.49 V, within
            ' a 6.9 V limit.
            l_Spannungsabfall = 2 * Me.KabelLaenge_m / (l_Querschnitt * CDbl(Me.KabelMaterial.Kappa_m_pro_ohm_qmm)) * l_Strom
            If (l_Spannungsabfall <= l_SpannungsabfallMax) Then
                ' A step that passes the voltage-drop test is still rejected if its permitted
                ' current for this material and laying method is below the inverter current.
                If (CDbl(Berechnung.Elektrik.NormVorgaben.getStrombelastbarkeit_A(Me.KabelMaterial, Me.KabelVerlegeart, CDec(l_Querschnitt))) >= l_Strom) Then
                    Return l_Querschnitt
                End If
            End If
        Next
        Return 0
    End Function

#End Region

End Class
End Namespace
