' Holds the cable data for one AC connection plan entry and converts it to and from XML by hand:
' an ID, a cable material, a laying method, a length in metres, a cross-section in mm² and a
' voltage drop in percent. WriteXml wraps the fields in an element named by Constants.c_Item.
' ReadXml walks the children of whatever element the reader is on and matches them by local name.
' Any field whose child element is missing keeps its current value, such as a default set by New.
Imports Galnelio.Berechnung
Imports Galnelio.Interface.Exporter.Pos
Imports Galnelio.Typ.Umrichter
Imports Galnelio.Typ.Zusatzinformation
Imports Galnelio.Typ.Wechselrichter
Imports Galnelio.Typ
Imports Galnelio.Tool.Xml
Imports System.Xml.Serialization
Namespace ACAnschlussPlan
Public Class Item
    Implements IXmlSerializable

    Private m_ID As Integer
    Private m_KabelMaterial As Galnelio.Typ.Kabelmaterial
    Private m_KabelVerlegeart As Galnelio.Typ.KabelVerlegeart
    Private m_KabelLaenge_m As Double
    Private m_KabelQuerschnitt_qmm As Double
    Private m_Spannungsabfall_prozent As Double

#Region "IXmlSerializable Member"

    Public Overridable Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Child elements may come in any order. Non-element nodes such as whitespace are stepped over
    ''' with Read, and the closing tag is consumed at the end so the caller's reader sits just past
    ''' this item.
    ''' </summary>
    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Dim elementname As String
        ' An empty element is consumed whole so the reader moves past it, and every field stays
        ' unchanged.
        If (reader.IsEmptyElement) Then
            Dim content As String = reader.ReadElementString
            Return
        End If

        Dim name As String = reader.LocalName
        reader.ReadStartElement(name)

        ' The loop stops only at an end tag whose local name matches the opening tag.
        While Not (reader.LocalName = name And reader.NodeType = Xml.XmlNodeType.EndElement)
            If reader.NodeType = Xml.XmlNodeType.Element Then
                elementname = reader.LocalName
                Select Case elementname
                    Case "ID"
                        Me.m_ID = Xml.XmlConvert.ToInt32(reader.ReadElementString)
                    Case "KabelMaterial"
                        ' Material and laying method get fresh instances that parse their own
                        ' content from the reader, matching the nesting WriteXml produces.
                        Me.m_KabelMaterial = New Galnelio.Typ.Kabelmaterial()
                        Me.m_KabelMaterial.ReadXml(reader)
                    Case "KabelVerlegeart"
                        Me.m_KabelVerlegeart = New Galnelio.Typ.KabelVerlegeart()
                        Me.m_KabelVerlegeart.ReadXml(reader)
                    Case "KabelLaenge_m"
                        Me.m_KabelLaenge_m = Xml.XmlConvert.ToDouble(reader.ReadElementString)
                    Case "KabelQuerschnitt_qmm"
                        Me.m_KabelQuerschnitt_qmm = Xml.XmlConvert.ToDouble(reader.ReadElementString)
                    Case "Spannungsabfall_prozent"
                        Me.m_Spannungsabfall_prozent = Xml.XmlConvert.ToDouble(reader.ReadElementString)
                    Case Else
                        ' Unknown elements are read and dropped so the fields after them still
                        ' load.
                        reader.ReadElementString()
                End Select
            Else
                ' If the stream ends before the closing tag, the method returns without calling
                ' ReadEndElement.
                If Not reader.Read() Then
                    Return
                End If
            End If
        End While
        reader.ReadEndElement()
    End Sub

    ''' <summary>
    ''' Children are written in this order: ID, length, cross-section, material, laying method,
    ''' voltage drop. XmlConvert makes the numbers culture-invariant, so 2.5 is always written as
    ''' "2.5". A Nothing material or laying method is left out, and reading the result back keeps
    ''' the field's prior value.
    ''' </summary>
    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        writer.WriteStartElement(Constants.c_Item)
        writer.WriteElementString("ID", Xml.XmlConvert.ToString(Me.m_ID))
        writer.WriteElementString("KabelLaenge_m", Xml.XmlConvert.ToString(Me.m_KabelLaenge_m))
        writer.WriteElementString("KabelQuerschnitt_qmm", Xml.XmlConvert.ToString(Me.m_KabelQuerschnitt_qmm))
        If (Not Me.m_KabelMaterial Is Nothing) Then
            writer.WriteStartElement("KabelMaterial")
            Me.m_KabelMaterial.WriteXml(writer)
            writer.WriteEndElement()
        End If
        If (Not Me.m_KabelVerlegeart Is Nothing) Then
            writer.WriteStartElement("KabelVerlegeart")
            Me.m_KabelVerlegeart.WriteXml(writer)
            writer.WriteEndElement()
        End If
        writer.WriteElementString("Spannungsabfall_prozent", Xml.XmlConvert.ToString(Me.m_Spannungsabfall_prozent))
        writer.WriteEndElement()
    End Sub

#End Region


    ''' <summary>
    ''' Defaults are a 10 m cable, material KUPFER and laying method AUFPUTZIMROHRODERKANAL.
    ''' Cross-section and voltage drop stay 0 until they are set.
    ''' </summary>
    Public Sub New()

        Me.ID = 0
        Me.KabelLaenge_m = 10
        Me.KabelMaterial = Galnelio.Typ.Kabelmaterial.KUPFER
        Me.KabelQuerschnitt_qmm = 0
        Me.KabelVerlegeart = Galnelio.Typ.KabelVerlegeart.AUFPUTZIMROHRODERKANAL
        Me.Spannungsabfall_prozent = 0
    End Sub
#Region "Eigenschaften"

    ''' <summary>
    ''' These properties pass values straight to the fields with no checks, so zero, negative or
    ''' Nothing values are stored as given.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return Me.m_ID
        End Get
        Set(ByVal value As Integer)
            Me.m_ID = value
        End Set
    End Property
#End Region

#Region "Eigenschaften"

    Public Property KabelMaterial As Typ.Kabelmaterial
        Get
            Return Me.m_KabelMaterial
        End Get
        Set(ByVal value As Typ.Kabelmaterial)
            Me.m_KabelMaterial = value
        End Set
    End Property
#End Region

#Region "Eigenschaften"

    Public Property KabelVerlegeart As Typ.KabelVerlegeart
        Get
            Return Me.m_KabelVerlegeart
        End Get
        Set(ByVal value As Typ.KabelVerlegeart)
            Me.m_KabelVerlegeart = value
        End Set
    End Property
#End Region

#Region "Eigenschaften"

    Public Property KabelLaenge_m As Double
        Get
            Return Me.m_KabelLaenge_m
        End Get
        Set(ByVal value As Double)
            Me.m_KabelLaenge_m = value
        End Set
    End Property
#End Region

#Region "Eigenschaften"

    Public Property KabelQuerschnitt_qmm As Double
        Get
            Return Me.m_KabelQuerschnitt_qmm
        End Get
        Set(ByVal value As Double)
            Me.m_KabelQuerschnitt_qmm = value
        End Set
    End Property
#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' The stored value is returned as is. Nothing here derives it from the length or
    ''' cross-section.
    ''' </summary>
    Public Property Spannungsabfall_prozent As Double
        Get
            Return Me.m_Spannungsabfall_prozent
        End Get
        Set(ByVal value As Double)
            Me.m_Spannungsabfall_prozent = value
        End Set
    End Property
#End Region

End Class
End Namespace
