' Holds nine design limits (seven Doubles, two Booleans) and converts them to and from XML through
' IXmlSerializable, with copying and value comparison on top. WriteXml writes one child element
' per value in a fixed order, each named after its property via NameOf. ReadXml walks the children
' of the enclosing element and hands each one to XmlReaderSelect, which matches by name, so input
' order does not matter. Copy, Equals, WriteXml and XmlReaderSelect all list the same nine fields,
' so a new field has to be added to each of them.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Public Class Auslegungsgrenzen
    Implements IXmlSerializable


    ''' <summary>
    ''' A new instance from the parameterless constructor starts with every field at 0 or False, and
    ''' ReadXml leaves that value in place for any element missing from the XML.
    ''' </summary>
    Private m_Einstrahlung_W_pro_qm As Double
    Private m_minTemperatur_grad As Double
    Private m_maxTemperatur_grad As Double
    Private m_minTemperaturFuerMpp_grad As Double
    Private m_minAuslegung_prozent As Double
    Private m_maxAuslegung_prozent As Double
    Private m_maxPhasenSchieflast_kW As Double
    Private m_PhasenSchieflastBeruecksichtigen As Boolean
    Private m_SymetrischeEinspeisungBeruecksichtigen As Boolean

    ''' <summary>
    ''' Returning Nothing is the usual IXmlSerializable answer; no schema is described here.
    ''' </summary>
    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the enclosing element, gives every child element to XmlReaderSelect, and leaves the
    ''' reader on the node after the closing tag.
    ''' </summary>
    Public Sub ReadXml(ByVal p_reader As XmlReader) Implements IXmlSerializable.ReadXml
        Dim xmlElementName As String

        Try
            ' An empty wrapper such as <X /> has no children, so it is consumed as an element
            ' string and every field keeps its value.
            If (p_reader.IsEmptyElement) Then
                p_reader.ReadElementString()
            Else
                ' The wrapper's local name is kept so the loop can recognise the end tag that
                ' closes it.
                xmlElementName = p_reader.LocalName
                p_reader.ReadStartElement(xmlElementName)
                While (((p_reader.LocalName = xmlElementName) And (p_reader.NodeType = System.Xml.XmlNodeType.EndElement)) = False)
                    ' Whitespace, comments and the end tags of inner elements are stepped over; if
                    ' the stream ends first, the method returns without reading the closing tag.
                    If Not (p_reader.NodeType = System.Xml.XmlNodeType.Element) Then
                        If p_reader.Read() = False Then Exit Sub
                        Continue While
                    End If

                    ' A handled element has already been read past its end tag, so no further Read
                    ' is needed; otherwise Read steps into the unknown element, and the same loop
                    ' then examines its children.
                    If (Me.XmlReaderSelect(p_reader) = True) Then
                        Continue While
                    Else
                        p_reader.Read()
                    End If
                End While
                ' Consumes the wrapper's end tag so the caller's reader continues with the next
                ' sibling.
                p_reader.ReadEndElement()
            End If
        Catch Ex As Exception
            ' Exceptions pass unchanged to the caller, for example a FormatException from
            ' XmlConvert for a value like "abc".
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after consuming a known element, with the reader placed after its end tag, and
    ''' returns False without moving the reader. Because the function is Overridable, a derived
    ''' class can handle extra element names and fall back to this one.
    ''' </summary>
    Public Overridable Function XmlReaderSelect(ByVal p_reader As System.Xml.XmlReader) As Boolean
        Dim xmlElementName As String
        xmlElementName = p_reader.LocalName
        If (xmlElementName = NameOf(maxAuslegung_prozent)) Then
            ' XmlConvert uses the invariant format, so "12.5" always parses as twelve and a half
            ' whatever the current culture is.
            Me.maxAuslegung_prozent = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(minAuslegung_prozent)) Then
            Me.minAuslegung_prozent = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(minTemperaturFuerMpp_grad)) Then
            Me.minTemperaturFuerMpp_grad = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(maxTemperatur_grad)) Then
            Me.maxTemperatur_grad = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(minTemperatur_grad)) Then
            Me.minTemperatur_grad = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(Einstrahlung_W_pro_qm)) Then
            Me.Einstrahlung_W_pro_qm = XmlConvert.ToDouble(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(SymetrischeEinspeisungBeruecksichtigen)) Then
            ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0".
            Me.SymetrischeEinspeisungBeruecksichtigen = XmlConvert.ToBoolean(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(PhasenSchieflastBeruecksichtigen)) Then
            Me.PhasenSchieflastBeruecksichtigen = XmlConvert.ToBoolean(p_reader.ReadElementString())
        ElseIf (xmlElementName = NameOf(maxPhasenSchieflast_kW)) Then
            Me.maxPhasenSchieflast_kW = XmlConvert.ToDouble(p_reader.ReadElementString())
        Else
            ' XML Eigenschaft nicht gefunden...
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes only the nine child elements; the caller writes the enclosing element, which is why
    ''' ReadXml reads that wrapper itself. Renaming a property changes its element name, and
    ''' XmlReaderSelect would then no longer match XML written before the rename.
    ''' </summary>
    Public Sub WriteXml(ByVal p_writer As XmlWriter) Implements IXmlSerializable.WriteXml
        ' Doubles are written in the invariant format, for example 80.5 becomes
        ' <maxAuslegung_prozent>80.5</maxAuslegung_prozent> even under a culture that uses a
        ' decimal comma.
        p_writer.WriteElementString(NameOf(maxAuslegung_prozent), XmlConvert.ToString(Me.m_maxAuslegung_prozent))
        p_writer.WriteElementString(NameOf(minAuslegung_prozent), XmlConvert.ToString(Me.m_minAuslegung_prozent))
        p_writer.WriteElementString(NameOf(minTemperaturFuerMpp_grad), XmlConvert.ToString(Me.m_minTemperaturFuerMpp_grad))
        p_writer.WriteElementString(NameOf(maxTemperatur_grad), XmlConvert.ToString(Me.m_maxTemperatur_grad))
        p_writer.WriteElementString(NameOf(minTemperatur_grad), XmlConvert.ToString(Me.m_minTemperatur_grad))
        p_writer.WriteElementString(NameOf(Einstrahlung_W_pro_qm), XmlConvert.ToString(Me.m_Einstrahlung_W_pro_qm))
        ' Booleans are written as "true" or "false".
        p_writer.WriteElementString(NameOf(SymetrischeEinspeisungBeruecksichtigen), XmlConvert.ToString(Me.m_SymetrischeEinspeisungBeruecksichtigen))
        p_writer.WriteElementString(NameOf(PhasenSchieflastBeruecksichtigen), XmlConvert.ToString(Me.m_PhasenSchieflastBeruecksichtigen))
        p_writer.WriteElementString(NameOf(maxPhasenSchieflast_kW), XmlConvert.ToString(Me.m_maxPhasenSchieflast_kW))
        Return
    End Sub

    ''' <summary>
    ''' XmlSerializer needs this constructor because it creates the object first and then calls
    ''' ReadXml.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameter order differs from the field declaration order. Copy and other callers must
    ''' pass values in this order, and swapping two Double arguments would compile without any
    ''' warning.
    ''' </summary>
    Public Sub New(ByVal p_maxAuslegung_prozent As Double, ByVal p_minAuslegung_prozent As Double, ByVal p_minTemperaturFuerMpp_grad As Double, p_maxTemperatur_grad As Double, p_minTemperatur_grad As Double, ByVal p_Einstrahlung_W_pro_qm As Double, ByVal p_SymetrischeEinspeisungBeruecksichtigen As Boolean, ByVal p_PhasenSchieflastBeruecksichtigen As Boolean, ByVal p_maxPhasenSchieflast_kW As Double)
        Me.m_maxAuslegung_prozent = p_maxAuslegung_prozent
        Me.m_minAuslegung_prozent = p_minAuslegung_prozent
        Me.m_minTemperaturFuerMpp_grad = p_minTemperaturFuerMpp_grad
        Me.m_maxTemperatur_grad = p_maxTemperatur_grad
        Me.m_minTemperatur_grad = p_minTemperatur_grad
        Me.m_Einstrahlung_W_pro_qm = p_Einstrahlung_W_pro_qm
        Me.m_SymetrischeEinspeisungBeruecksichtigen = p_SymetrischeEinspeisungBeruecksichtigen
        Me.m_PhasenSchieflastBeruecksichtigen = p_PhasenSchieflastBeruecksichtigen
        Me.m_maxPhasenSchieflast_kW = p_maxPhasenSchieflast_kW
        Return
    End Sub

    ''' <summary>
    ''' Every setter stores its value unchecked, so nothing keeps a minimum below its maximum or a
    ''' percentage within any range.
    ''' </summary>
    Public Property Einstrahlung_W_pro_qm As Double
        Get
            Return m_Einstrahlung_W_pro_qm
        End Get
        Set(value As Double)
            m_Einstrahlung_W_pro_qm = value
        End Set
    End Property
    Public Property minTemperatur_grad As Double
        Get
            Return Me.m_minTemperatur_grad
        End Get
        Set(value As Double)
            Me.m_minTemperatur_grad = value
        End Set
    End Property
    Public Property maxTemperatur_grad As Double
        Set(value As Double)
            Me.m_maxTemperatur_grad = value
        End Set
        Get
            Return Me.m_maxTemperatur_grad
        End Get
    End Property
    Public Property minTemperaturFuerMpp_grad As Double
        Set(value As Double)
            Me.m_minTemperaturFuerMpp_grad = value
        End Set
        Get
            Return Me.m_minTemperaturFuerMpp_grad
        End Get
    End Property
    Public Property minAuslegung_prozent As Double
        Set(value As Double)
            Me.m_minAuslegung_prozent = value
        End Set
        Get
            Return Me.m_minAuslegung_prozent
        End Get
    End Property
    Public Property maxAuslegung_prozent As Double
        Set(value As Double)
            Me.m_maxAuslegung_prozent = value
        End Set
        Get
            Return Me.m_maxAuslegung_prozent
        End Get
    End Property
    Public Property maxPhasenSchieflast_kW As Double
        Set(value As Double)
            Me.m_maxPhasenSchieflast_kW = value
        End Set
        Get
            Return Me.m_maxPhasenSchieflast_kW
        End Get
    End Property
    Public Property PhasenSchieflastBeruecksichtigen As Boolean
        Set(value As Boolean)
            Me.m_PhasenSchieflastBeruecksichtigen = value
        End Set
        Get
            Return Me.m_PhasenSchieflastBeruecksichtigen
        End Get
    End Property
    Public Property SymetrischeEinspeisungBeruecksichtigen As Boolean
        Set(value As Boolean)
            Me.m_SymetrischeEinspeisungBeruecksichtigen = value
        End Set
        Get
            Return Me.m_SymetrischeEinspeisungBeruecksichtigen
        End Get
    End Property
    ''' <summary>
    ''' Builds a separate instance from the same nine values; all of them are value types, so
    ''' changing the copy leaves the original untouched.
    ''' </summary>
    Public Function Copy() As Auslegungsgrenzen
        Try
            Return New Auslegungsgrenzen(Me.m_maxAuslegung_prozent, Me.m_minAuslegung_prozent, Me.m_minTemperaturFuerMpp_grad, Me.m_maxTemperatur_grad, Me.m_minTemperatur_grad, Me.m_Einstrahlung_W_pro_qm, Me.m_SymetrischeEinspeisungBeruecksichtigen, Me.m_PhasenSchieflastBeruecksichtigen, Me.m_maxPhasenSchieflast_kW)
        Catch ex As Exception
            Console.WriteLine(ex.Message + vbCrLf + ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Two Nothing references count as equal, and exactly one Nothing counts as unequal. Otherwise
    ''' every field is compared exactly, so 0.1 + 0.2 and 0.3 differ, and a NaN field makes an
    ''' instance unequal even to itself.
    ''' </summary>
    Public Shared Function Equals(ByVal p_objA As Auslegungsgrenzen, ByVal p_objB As Auslegungsgrenzen) As Boolean
        If (p_objA Is Nothing And p_objB Is Nothing) Then Return True
        If (p_objA IsNot Nothing And p_objB Is Nothing) Then Return False
        If (p_objA Is Nothing And p_objB IsNot Nothing) Then Return False
        If (p_objA.m_maxAuslegung_prozent <> p_objB.m_maxAuslegung_prozent) Then Return False
        If (p_objA.m_minAuslegung_prozent <> p_objB.m_minAuslegung_prozent) Then Return False
        If (p_objA.m_minTemperaturFuerMpp_grad <> p_objB.m_minTemperaturFuerMpp_grad) Then Return False
        If (p_objA.m_maxTemperatur_grad <> p_objB.m_maxTemperatur_grad) Then Return False
        If (p_objA.m_minTemperatur_grad <> p_objB.m_minTemperatur_grad) Then Return False
        If (p_objA.m_Einstrahlung_W_pro_qm <> p_objB.m_Einstrahlung_W_pro_qm) Then Return False
        If (p_objA.m_SymetrischeEinspeisungBeruecksichtigen <> p_objB.m_SymetrischeEinspeisungBeruecksichtigen) Then Return False
        If (p_objA.m_PhasenSchieflastBeruecksichtigen <> p_objB.m_PhasenSchieflastBeruecksichtigen) Then Return False
        If (p_objA.m_maxPhasenSchieflast_kW <> p_objB.m_maxPhasenSchieflast_kW) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the shared Equals, so = compares values and not references; use Is to test
    ''' identity.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal p_objA As Auslegungsgrenzen, ByVal p_objB As Auslegungsgrenzen) As Boolean
        If (Equals(p_objA, p_objB)) Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Always returns the opposite of =, including when one or both operands are Nothing.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal p_objA As Auslegungsgrenzen, ByVal p_objB As Auslegungsgrenzen) As Boolean
        If (Equals(p_objA, p_objB)) Then
            Return False
        Else
            Return True
        End If
    End Operator
End Class
