' Models a cable run made of a cable, its one-way length in metres, connection, plug and run-type
' objects, and a roof ID, and moves that state to and from XML. ReadXml walks the children of the
' element the reader is on and passes each one to ReadXmlSelect, which picks the field by element
' name and lets the matching object read its own element. WriteXml writes only the child elements,
' so the caller supplies the wrapping element. The parameterised constructor stores the result of
' each argument's Copy, and copy() goes through that constructor.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Reflection

Imports Galnelio.[Interface].Artikel
Imports Galnelio.Typ

Namespace Verkabelung

    Public Class Strecke
        Implements System.Xml.Serialization.IXmlSerializable
        Implements [Interface].Elektrik.IStrecke


#Region "Memeber"

        ''' <summary>
        ''' Built on reading from the type named in the Typ attribute; ToString and
        ''' getWiderstand_Ohm use it without a null check, so it must be set before either is
        ''' called.
        ''' </summary>
        Private m_Kabel As [Interface].Elektrik.IKabel
        ''' <summary>
        ''' Kept as Double, although the constructor takes a Decimal and ReadXmlSelect parses the
        ''' text as Decimal.
        ''' </summary>
        Private m_EinfacheLaenge_m As Double
        Private m_Anschluss As Galnelio.Typ.Anschluss
        Private m_Stecker As Galnelio.Typ.Stecker
        Private m_StreckenTyp As Galnelio.Typ.Strecke

        Private m_DachID As Integer

#End Region

#Region "Interface"

        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function


        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Try
                Dim strTypName As String

                ' An empty element such as <Strecke/> has no end tag, so it is consumed as a whole
                ' and every field keeps its value.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Exit Sub
                End If

                ' The element name is kept so that the loop stops at the matching end tag,
                ' whatever name the parent gave this element.
                strTypName = reader.LocalName

                reader.ReadStartElement(strTypName)

                Do While Not (reader.LocalName = strTypName And reader.NodeType = XmlNodeType.EndElement)
                    If reader.NodeType = XmlNodeType.Element Then
                        ' A known element is consumed completely by ReadXmlSelect; for an unknown
                        ' one, Read moves only one node, so this loop then visits that element's
                        ' children in turn.
                        If Not ReadXmlSelect(reader) Then
                            reader.Read()
                        End If
                    Else
                        ' Read returns False at the end of the input; the loop then ends without
                        ' ReadEndElement.
                        If Not reader.Read Then
                            Exit Sub
                        End If
                    End If
                Loop

                ' Consumes the closing tag, which leaves the reader just after this element for
                ' the caller.
                reader.ReadEndElement()

            Catch ex As Exception
                ' A failure is written to the console and passed on to the caller. Fields read
                ' before it keep their new values.
                Console.WriteLine("Automatisch erzeugte Fehlermeldung: " & ex.Message & vbCrLf & ex.StackTrace)
                Throw
            End Try
        End Sub

        Public Function ReadXmlSelect(ByVal reader As System.Xml.XmlReader) As Boolean Implements [Interface].Object.IObject.ReadXmlSelect

            Dim objType As Type
            Dim strTyp As String

            Select Case reader.LocalName

                Case "Kabel"
                    ' WriteXml stores the assembly-qualified name here; Type.GetType returns
                    ' Nothing when it cannot resolve the name.
                    strTyp = reader.GetAttribute("Typ")
                    objType = Type.GetType(strTyp)
                    ' Only a concrete class that implements IKabel is created; otherwise Skip
                    ' consumes the whole Kabel element and m_Kabel keeps its previous value.
                    If objType IsNot Nothing AndAlso GetType([Interface].Elektrik.IKabel).IsAssignableFrom(objType) AndAlso objType.IsClass AndAlso Not objType.IsAbstract Then
                        ' CreateInstance with no arguments calls the public parameterless
                        ' constructor of the named type.
                        Me.m_Kabel = CType(objType.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IKabel)
                        ' The reader is still on the Kabel start tag, so the cable reads the whole
                        ' element, its tags included.
                        Me.m_Kabel.ReadXml(reader)
                    Else
                        reader.Skip()
                    End If
                Case "EinfacheLaenge_m"
                    ' The parsed Decimal is widened to Double for the field.
                    Me.m_EinfacheLaenge_m = Helper.XML.XMLStringToDecimal(reader.ReadElementString(), 0D)
                Case "DachID"
                    Me.m_DachID = Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                Case "Anschluss"
                    ' A new instance is created for each element and reads the element from its
                    ' start tag.
                    Me.m_Anschluss = New Galnelio.Typ.Anschluss
                    Me.m_Anschluss.ReadXml(reader)
                Case "Stecker"
                    Me.m_Stecker = New Galnelio.Typ.Stecker
                    Me.m_Stecker.ReadXml(reader)
                Case "StreckenTyp"
                    Me.m_StreckenTyp = New Galnelio.Typ.Strecke
                    Me.m_StreckenTyp.ReadXml(reader)
                Case Else
                    ' False tells ReadXml that nothing was consumed and that it must advance the
                    ' reader itself.
                    Return False
            End Select

            Return True

        End Function


        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            ' Fields that are Nothing are left out; on reading, a missing element leaves the field
            ' unchanged.
            If Me.m_Kabel IsNot Nothing Then
                writer.WriteStartElement("Kabel")
                ' The full assembly-qualified name allows Type.GetType to find the cable class
                ' again, even when it lives in another assembly.
                writer.WriteAttributeString("Typ", Me.m_Kabel.GetType.AssemblyQualifiedName)
                Me.m_Kabel.WriteXml(writer)
                writer.WriteEndElement()
            End If

            If Me.m_Anschluss IsNot Nothing Then
                writer.WriteStartElement("Anschluss")
                Me.m_Anschluss.WriteXml(writer)
                writer.WriteEndElement()
            End If

            If Me.m_Stecker IsNot Nothing Then
                writer.WriteStartElement("Stecker")
                Me.m_Stecker.WriteXml(writer)
                writer.WriteEndElement()
            End If

            If Me.m_StreckenTyp IsNot Nothing Then
                writer.WriteStartElement("StreckenTyp")
                Me.m_StreckenTyp.WriteXml(writer)
                writer.WriteEndElement()
            End If

            ' XmlConvert writes culture-invariant text. Length and DachID are always written, even
            ' when they are 0.
            writer.WriteElementString("EinfacheLaenge_m", XmlConvert.ToString(m_EinfacheLaenge_m))

            writer.WriteElementString("DachID", XmlConvert.ToString(Me.m_DachID))
        End Sub

#End Region

#Region "Designer"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The length arrives as Decimal and is stored as Double.
        ''' </summary>
        Public Sub New(ByVal p_Kable As [Interface].Elektrik.IKabel, ByVal p_EinfacheLaenge_m As Decimal, _
        ByVal p_Stecker As Galnelio.Typ.Stecker, ByVal p_Strecke As Galnelio.Typ.Strecke, ByVal p_Anschluss As Galnelio.Typ.Anschluss, ByVal p_DachID As Integer)
            MyBase.New()

            If p_Kable IsNot Nothing Then
                ' Each reference argument is stored as its own Copy, not as the caller's object. A
                ' Nothing argument leaves the field Nothing.
                Me.Kabel = CType(p_Kable.Copy, [Interface].Elektrik.IKabel)
            End If

            Me.EinfacheLaenge_m = CType(p_EinfacheLaenge_m, Double)

            If p_Stecker IsNot Nothing Then
                Me.Stecker = CType(p_Stecker.Copy, Galnelio.Typ.Stecker)
            End If

            If p_Strecke IsNot Nothing Then
                Me.StreckenTyp = CType(p_Strecke.Copy, Galnelio.Typ.Strecke)
            End If

            If p_Anschluss IsNot Nothing Then
                Me.Anschluss = CType(p_Anschluss.Copy, Galnelio.Typ.Anschluss)
            End If

            Me.DachID = p_DachID
        End Sub

#End Region

#Region "Member des Interface IStrecke"

        ''' <summary>
        ''' Kabel der Strecke
        ''' </summary>
        Public Property Kabel() As [Interface].Elektrik.IKabel Implements [Interface].Elektrik.IStrecke.Kabel
            Get
                Return Me.m_Kabel
            End Get
            Set(ByVal value As [Interface].Elektrik.IKabel)
                Me.m_Kabel = value
            End Set
        End Property

        ''' <summary>
        ''' Einfache Länge der Strecke in m
        ''' </summary>
        Public Property EinfacheLaenge_m() As Double Implements [Interface].Elektrik.IStrecke.EinfacheLaenge_m
            Get
                Return Me.m_EinfacheLaenge_m
            End Get
            Set(ByVal value As Double)
                Me.m_EinfacheLaenge_m = value
            End Set
        End Property

        ''' <summary>
        ''' Anschlussart der Strecke, Typ-Objekt
        ''' </summary>
        Public Property Anschluss() As Galnelio.Typ.Anschluss Implements [Interface].Elektrik.IStrecke.Anschluss
            Get
                Return Me.m_Anschluss
            End Get
            Set(ByVal value As Galnelio.Typ.Anschluss)
                Me.m_Anschluss = value
            End Set
        End Property

        ''' <summary>
        ''' was für ein Stecker soll Verwendung finden
        ''' </summary>
        Public Property Stecker() As Galnelio.Typ.Stecker Implements [Interface].Elektrik.IStrecke.Stecker
            Get
                Return Me.m_Stecker
            End Get
            Set(ByVal value As Galnelio.Typ.Stecker)
                Me.m_Stecker = value
            End Set
        End Property

        ''' <summary>
        ''' für was wird die Strecke verwendet
        ''' </summary>
        Public Property StreckenTyp() As Galnelio.Typ.Strecke Implements [Interface].Elektrik.IStrecke.StreckenTyp
            Get
                Return Me.m_StreckenTyp
            End Get
            Set(ByVal value As Galnelio.Typ.Strecke)
                Me.m_StreckenTyp = value
            End Set
        End Property

        Public Property DachID() As Integer Implements [Interface].Elektrik.IStrecke.DachID
            Get
                Return Me.m_DachID
            End Get
            Set(ByVal value As Integer)
                Me.m_DachID = value
            End Set
        End Property

        Public Function copy() As Strecke
            ' Current values are passed through the constructor, so the new run holds the Copy of
            ' each member object; the CType calls do not change the types.
            Return New Strecke(CType(Me.Kabel, [Interface].Elektrik.IKabel), CType(Me.EinfacheLaenge_m, Decimal), CType(Me.Stecker, Galnelio.Typ.Stecker), CType(Me.StreckenTyp, Galnelio.Typ.Strecke), CType(Me.Anschluss, Galnelio.Typ.Anschluss), Me.DachID)
        End Function


        ''' <summary>
        ''' Widerstand der Strecke (Hin- und Rückleiter) in Ohm
        ''' </summary>
        Public Function getWiderstand_Ohm() As Decimal
            If Me IsNot Nothing Then
                ' R = 2 · L / (A · κ), where the factor 2 counts the outgoing and the return
                ' conductor. κ is always taken from KUPFER, whatever the cable's material.
                ' Example: L = 10 m and A = 2.5 mm² give 20 / (2.5 · κ) = 8 / κ ohms.
                Return CType(2 * Me.m_EinfacheLaenge_m / (Me.m_Kabel.Nennquerschnitt_mm2 * CType(Galnelio.Typ.Kabelmaterial.KUPFER.Kappa_m_pro_ohm_qmm, Double)), Decimal)
            Else
                Return CType(0.0, Decimal)
            End If
        End Function

        Public Overrides Function ToString() As String
            ' Shows the cable's Typ, so Kabel must be set.
            Return Me.Kabel.Typ
        End Function

        ''' <summary>
        ''' Returns the runtime type, which is a subclass when the object was created as one.
        ''' </summary>
        Public Function gettyp() As System.Type Implements [Interface].Elektrik.IStrecke.gettyp
            Return Me.GetType()
        End Function

        ''' <summary>
        ''' The IObject Copy member is private and passes the call on to copy(), returning the
        ''' result as Object.
        ''' </summary>
        Private Function Copy1() As Object Implements [Interface].Object.IObject.Copy
            Return Me.copy()
        End Function


#End Region

    End Class

End Namespace
