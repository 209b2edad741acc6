' Adapter stage that holds an optional electrical plug connection (AdapterStecker) and socket
' connection (AdapterBuchse), each as an IVerbindung, and moves them to and from XML alongside the
' base data. WriteXml writes the base data first, then one element per connection that is set,
' tagged with its assembly-qualified type name. ReadXml reverses this: it resolves that type name,
' checks it with PruefeVerbindungsTyp, creates the object by reflection and lets it read its own
' element. Equals compares both connections and Anzahl, and the = and <> operators and Copy build
' on the same fields.
Imports System.Xml.Serialization

Namespace Stufe
Partial Public Class Adapter
    Inherits Base

#Region "Attribute"

    ' AdapterBuchse über das neue Interface
    Private m_AdapterStecker As Galnelio.Interface.Elektrik.IVerbindung
    Private m_AdapterBuchse As Galnelio.Interface.Elektrik.IVerbindung
#End Region

#Region "implementiert: IXmlSerializable"

    ''' <summary>
    ''' Returning Nothing is the usual IXmlSerializable answer when no schema is supplied.
    ''' </summary>
    Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Deserialisierung der AdapterStecker und AdapterBuchsen
    ''' </summary>
    ''' <param name="reader">Quelle</param>
    Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Try
            ' An element such as <Adapter/> has no children and no end tag, so it is consumed here
            ' and both connections keep their current values.
            If reader.IsEmptyElement = True Then
                reader.ReadElementString()
                Exit Sub
            End If
            ' The name is kept so the loop can stop at the matching end tag, whatever the element
            ' is called.
            Dim strName As String = reader.LocalName
            Dim type_AdapterBuchse As Type
            Dim strTypeAdapterStecker As String
            Dim type_AdapterStecker As Type
            Dim strTypeAdapterbuchse As String

            ' Einlesen des Start-Elements
            reader.ReadStartElement(strName)

            Do While Not (reader.LocalName = strName _
                    And reader.NodeType = Xml.XmlNodeType.EndElement)

                ' Only element nodes are dispatched, and whitespace, text and comments are stepped
                ' over; if the stream ends early, the sub returns without reading an end element.
                If reader.NodeType = Xml.XmlNodeType.Element Then
                    Select Case reader.LocalName
                        Case "Base"
                            ' The base class reads its own element, which holds Anzahl.
                            MyBase.ReadXml(reader)
                        Case "AdapterStecker"
                            strTypeAdapterStecker = reader.GetAttribute("type")
                            ' Type.GetType returns Nothing for a name it cannot resolve, so that
                            ' element is skipped with its children and m_AdapterStecker is left
                            ' unchanged; a missing type attribute makes Type.GetType throw
                            ' instead.
                            type_AdapterStecker = Type.GetType(strTypeAdapterStecker)
                            If Not type_AdapterStecker Is Nothing Then
                                PruefeVerbindungsTyp(type_AdapterStecker)
                                ' CreateInstance with no arguments calls the public parameterless
                                ' constructor, and the new connection then reads its own XML from
                                ' the current position.
                                Me.m_AdapterStecker =
                                    CType(type_AdapterStecker.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), Galnelio.Interface.Elektrik.IVerbindung)
                                Me.m_AdapterStecker.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        Case "AdapterBuchse"
                            strTypeAdapterbuchse = reader.GetAttribute("type")
                            ' Handled the same way as AdapterStecker, but stored in
                            ' m_AdapterBuchse.
                            type_AdapterBuchse = Type.GetType(strTypeAdapterbuchse)
                            If Not type_AdapterBuchse Is Nothing Then
                                PruefeVerbindungsTyp(type_AdapterBuchse)
                                Me.m_AdapterBuchse =
                                    CType(type_AdapterBuchse.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), Galnelio.Interface.Elektrik.IVerbindung)
                                Me.m_AdapterBuchse.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        Case Else
                            ' Unrecognised elements are read and discarded, so extra data in the
                            ' XML does not stop the loop.
                            reader.ReadElementString()
                    End Select
                Else
                    If Not reader.Read() Then
                        Exit Sub
                    End If
                End If
            Loop

            ' Abschliessenden EndElement node einlesen
            reader.ReadEndElement()

        Catch ex As Exception
            ' Errors are logged and passed on to the caller.
            Console.WriteLine("..." & ex.Message & "..." & ex.StackTrace)
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Type.GetType can name any class. Interfaces and abstract classes report IsAbstract and
    ''' cannot be created, and other types would fail the CType cast. Example: IVerbindung itself is
    ''' rejected as abstract.
    ''' </summary>
    Private Shared Sub PruefeVerbindungsTyp(ByVal p_Type As Type)
        If p_Type.IsAbstract OrElse
            Not GetType(Galnelio.Interface.Elektrik.IVerbindung).IsAssignableFrom(p_Type) Then
            ' ReadXml logs this exception and passes it on, so reading stops and the adapter keeps
            ' only the values read so far.
            Throw New InvalidCastException(p_Type.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Serialisierung der AdapterStecker und AdapterBuchsen
    ''' </summary>
    ''' <param name="writer">Ziel</param>
    Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

        ' Serialisierung der Basisklasse
        MyBase.WriteXml(writer)

        'Serialisierung der Daten der Klasse Stufe
        If Not Me.m_AdapterStecker Is Nothing Then
            ' The element name and the type attribute match what ReadXml looks for, and the
            ' assembly-qualified name lets Type.GetType find the class in another assembly.
            writer.WriteStartElement("AdapterStecker")
            writer.WriteAttributeString("type", Me.m_AdapterStecker.GetType.AssemblyQualifiedName)
            Me.m_AdapterStecker.WriteXml(writer)
            writer.WriteEndElement()
        End If
        ' A connection that is Nothing writes no element, so reading the XML into a new Adapter
        ' leaves that field Nothing.
        If Not Me.m_AdapterBuchse Is Nothing Then
            writer.WriteStartElement("AdapterBuchse")
            writer.WriteAttributeString("type", Me.m_AdapterBuchse.GetType.AssemblyQualifiedName)
            Me.m_AdapterBuchse.WriteXml(writer)
            writer.WriteEndElement()
        End If
    End Sub

#End Region
#Region "Konstruktor/Destruktor"

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Checks run in a fixed order: null adapters, then one-sided missing connections, then each
    ''' connection's own Equals, then Anzahl. Example: two Nothing adapters give True, and adapters
    ''' with no plug, equal sockets and Anzahl 2 against 3 fail only at the last check.
    ''' </summary>
    Public Shared Overloads Function Equals(ByVal p_objA As Adapter,
                                            ByVal p_objB As Adapter) As Boolean
        If p_objA Is Nothing AndAlso Not p_objB Is Nothing Then
            Return False
        ElseIf Not p_objA Is Nothing AndAlso p_objB Is Nothing Then
            Return False
        ElseIf p_objA Is Nothing AndAlso p_objB Is Nothing Then
            Return True
        ElseIf p_objA.m_AdapterStecker Is Nothing AndAlso Not p_objB.m_AdapterStecker Is Nothing Then
            Return False
        ElseIf Not p_objA.m_AdapterStecker Is Nothing AndAlso p_objB.m_AdapterStecker Is Nothing Then
            Return False
        ElseIf p_objA.m_AdapterBuchse Is Nothing AndAlso Not p_objB.m_AdapterBuchse Is Nothing Then
            Return False
        ElseIf Not p_objA.m_AdapterBuchse Is Nothing AndAlso p_objB.m_AdapterBuchse Is Nothing Then
            Return False
        ElseIf Not p_objA.m_AdapterStecker Is Nothing AndAlso Not p_objB.m_AdapterStecker Is Nothing _
            AndAlso Not p_objA.m_AdapterStecker.Equals(p_objB.m_AdapterStecker) Then
            Return False
        ElseIf Not p_objA.m_AdapterBuchse Is Nothing AndAlso Not p_objB.m_AdapterBuchse Is Nothing _
            AndAlso Not p_objA.m_AdapterBuchse.Equals(p_objB.m_AdapterBuchse) Then
            Return False
        ElseIf Not p_objA.Anzahl = p_objB.Anzahl Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Delegating to the shared Equals lets Nothing = Nothing return True without a
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Overloads Operator =(ByVal objA As Adapter, ByVal objB As Adapter) As Boolean
        Return Adapter.Equals(objA, objB)
    End Operator

    Public Shared Overloads Operator <>(ByVal objA As Adapter, ByVal objB As Adapter) As Boolean
        Return Not Adapter.Equals(objA, objB)
    End Operator

    ''' <summary>
    ''' Shadows hides the base Copy only when the call is made through an Adapter reference. The
    ''' current connection references and Anzahl go to the three-argument constructor, and any
    ''' exception is printed and gives Nothing.
    ''' </summary>
    Public Shadows Function Copy() As Adapter
        Try
            If Me Is Nothing Then
                Return Nothing
            Else
                Return New Adapter(Me.m_AdapterStecker, Me.m_AdapterBuchse, Me.Anzahl)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message & "..." & ex.StackTrace)
            Return Nothing
        End Try
    End Function
#End Region
#Region "Eigenschaften"

    ''' <summary>
    ''' The setter stores the value unchecked; Nothing removes the AdapterStecker element from
    ''' WriteXml output, and Equals treats it as different from any set connection.
    ''' </summary>
    Public Property AdapterStecker As Galnelio.Interface.Elektrik.IVerbindung
        Get
            Return Me.m_AdapterStecker
        End Get
        Set(value As Galnelio.Interface.Elektrik.IVerbindung)
            Me.m_AdapterStecker = value
        End Set
    End Property

    Public Property AdapterBuchse As Galnelio.Interface.Elektrik.IVerbindung
        Get
            Return Me.m_AdapterBuchse
        End Get
        Set(value As Galnelio.Interface.Elektrik.IVerbindung)
            Me.m_AdapterBuchse = value
        End Set
    End Property

#End Region
End Class
End Namespace
