' Holds an electrical strand-coupling-line object (an IStrangkoppelleitung) and a node count, and
' lets both round-trip through XmlSerializer via IXmlSerializable. WriteXml writes an AnzahlKnoten
' element and, when a line object is set, an Interface element whose Type attribute names the
' concrete class. ReadXml reverses this by creating that class through reflection and handing the
' reader to the object's own ReadXml. Equals and the =/<> operators compare both values, and Copy
' builds a new Data from the current field values.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports Galnelio.Helper.XML

Namespace Stufe.Strangkoppelleitung

    Partial Public Class Data
        Implements IXmlSerializable

#Region "Member"

        ''' <summary>
        ''' The line object; it may be Nothing, in which case WriteXml omits the Interface element
        ''' and Equals compares only the node count.
        ''' </summary>
        Private m_IStrangkoppelleitung As [Interface].Elektrik.IStrangkoppelleitung
        ''' <summary>
        ''' Node count, stored and compared as given; ReadXml fills it from the AnzahlKnoten element
        ''' text.
        ''' </summary>
        Private m_AnzahlKnoten As Integer

#End Region 'Member

#Region "Interface"

        ''' <summary>
        ''' Returning Nothing is the usual IXmlSerializable convention when no schema is supplied.
        ''' </summary>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function
        ''' <summary>
        ''' Reads the wrapper element itself, while WriteXml writes only the content. Any exception
        ''' is written to the console and then passed on to the caller.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
            Dim strXMLSelf As String
            Dim typInterface As Type
            Dim strTypeName As String
            Dim strLocalName As String

            Try

                ' An empty wrapper such as <Data/> is consumed and both fields keep their current
                ' values.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Return
                End If

                ' Self
                strXMLSelf = reader.LocalName
                reader.ReadStartElement(strXMLSelf)

                ' Each pass either handles one child element or advances one node, until the
                ' wrapper's own end tag is reached.
                Do

                    If ((reader.LocalName = strXMLSelf) And _
                        (reader.NodeType = XmlNodeType.EndElement)) Then
                        Exit Do ' springt an das Ende der Schleife
                    End If

                    If (reader.NodeType = XmlNodeType.Element) Then
                        strLocalName = reader.LocalName

                        Select Case strLocalName

                            Case "AnzahlKnoten"
                                ' Proberty

                                m_AnzahlKnoten = XMLStringToInt32(reader.ReadElementString, 0)
                                ' zur nächsten Zeile

                            Case "Interface"
                                ' Interface

                                strTypeName = reader.GetAttribute("Type")
                                ' The name is the assembly-qualified name written by WriteXml, so
                                ' Type.GetType can resolve classes from other assemblies.
                                typInterface = Type.GetType(strTypeName)

                                ' The type must be a concrete class implementing both interfaces,
                                ' since it is created with a parameterless constructor and must
                                ' read its own XML; otherwise the whole element is skipped and the
                                ' field is left unchanged.
                                If ((typInterface IsNot Nothing) AndAlso _
                                    typInterface.IsClass AndAlso _
                                    (Not typInterface.IsAbstract) AndAlso _
                                    GetType([Interface].Elektrik.IStrangkoppelleitung).IsAssignableFrom(typInterface) AndAlso _
                                    GetType(IXmlSerializable).IsAssignableFrom(typInterface)) Then

                                    m_IStrangkoppelleitung = CType(typInterface.InvokeMember(Nothing, _
                                                        Reflection.BindingFlags.CreateInstance, _
                                                        Nothing, Nothing, Nothing), _
                                                        [Interface].Elektrik.IStrangkoppelleitung)

                                    ' The reader is still on the Interface start tag, so the
                                    ' nested ReadXml consumes the entire Interface element,
                                    ' including its wrapper.
                                    CType(m_IStrangkoppelleitung, IXmlSerializable).ReadXml(reader)

                                Else
                                    reader.Skip()
                                End If

                            Case Else
                                ' Proberty
                                reader.ReadElementString()

                        End Select
                    Else
                        ' Non-element nodes such as whitespace are stepped over; if the stream
                        ' ends first, the method returns without reading the end tag.
                        If (Not reader.Read()) Then
                            Return
                        End If
                    End If

                Loop

                ' The loop leaves the reader on the wrapper's end tag, and this call consumes it
                ' so the caller continues after this object.
                reader.ReadEndElement() ' self

            Catch ex As Exception
                Console.WriteLine(ex.Message & ex.StackTrace)
                Throw
            End Try


        End Sub
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml

            ' AnzahlKnoten is always written, even when it is 0.
            writer.WriteElementString("AnzahlKnoten", XmlConvert.ToString(m_AnzahlKnoten))

            If (m_IStrangkoppelleitung IsNot Nothing) Then

                'Write InterfaceProperty
                writer.WriteStartElement("Interface")
                ' The assembly-qualified name lets ReadXml find the same class again through
                ' Type.GetType.
                writer.WriteAttributeString("Type", m_IStrangkoppelleitung.GetType.AssemblyQualifiedName)
                CType(m_IStrangkoppelleitung, IXmlSerializable).WriteXml(writer)
                writer.WriteEndElement()

            End If

        End Sub

#End Region 'Interface

#Region "New"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'New

#Region "Methoden"

        ''' <summary>
        ''' Compares two individual objects.
        ''' </summary>
        Public Overloads Shared Function Equals(ByVal objA As Data, ByVal objB As Data) As Boolean

            ' Check for null values.
            If objA Is Nothing AndAlso objB Is Nothing Then
                Return True
            ElseIf objA Is Nothing OrElse objB Is Nothing Then
                Return False
            ElseIf objA.IStrangkoppelleitung Is Nothing AndAlso objB.IStrangkoppelleitung Is Nothing Then
                ' With no line object on either side, only the counts decide; for example,
                ' (Nothing, 3) against (Nothing, 3) gives True.
                Return (objA.AnzahlKnoten = objB.AnzahlKnoten)
            ElseIf objA.IStrangkoppelleitung Is Nothing OrElse objB.IStrangkoppelleitung Is Nothing Then
                Return False
            ElseIf (Not objA.IStrangkoppelleitung.Equals(objB.IStrangkoppelleitung)) Then
                Return False
            ElseIf (Not objA.AnzahlKnoten = objB.AnzahlKnoten) Then
                Return False
            End If

            'wenn alle Proberties gleich...
            Return True

        End Function

#End Region 'Methoden

#Region "Shared/Static"

        ''' <summary>
        ''' Compares two individual objects.
        ''' </summary>
        Public Overloads Shared Operator =(ByVal objA As Data, ByVal objB As Data) As Boolean

            ' Inside the operator, the call binds to the shared Equals overload. Because that
            ' method tests for null with Is, the = operator is not invoked again.
            Return Equals(objA, objB)

        End Operator

        ''' <summary>
        ''' Compares two individual objects.
        ''' </summary>
        Public Overloads Shared Operator <>(ByVal objA As Data, ByVal objB As Data) As Boolean

            Return Not Equals(objA, objB)

        End Operator

#End Region ' Shared/Static

#Region "Copy"
        Public Function Copy() As Data

            Try

                If (Me Is Nothing) Then
                    Return Nothing
                End If

                ' The new Data gets the same line-object reference and node count; whether the
                ' line object is duplicated depends on that constructor.
                Return New Data(m_IStrangkoppelleitung, m_AnzahlKnoten)
            Catch ex As Exception
                ' A failure is logged to the console and Nothing is returned instead of throwing.
                Console.WriteLine(ex.Message & ex.StackTrace)
                Return Nothing
            End Try

        End Function
#End Region 'Copy

#Region "Propertis"

        Public Property IStrangkoppelleitung() As [Interface].Elektrik.IStrangkoppelleitung
            Get
                Return m_IStrangkoppelleitung
            End Get
            Set(ByVal value As [Interface].Elektrik.IStrangkoppelleitung)
                m_IStrangkoppelleitung = value
            End Set
        End Property

        Public Property AnzahlKnoten() As Integer
            Get
                Return m_AnzahlKnoten
            End Get
            Set(ByVal value As Integer)
                m_AnzahlKnoten = value
            End Set
        End Property

#End Region 'Propertis

    End Class

End Namespace
