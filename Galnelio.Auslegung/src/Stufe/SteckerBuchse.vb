' Holds a socket and a plug, both IVerbindung objects, together with an integer PereferieID and a
' quantity, and converts this group to and from XML. WriteXml stores each connection's concrete
' runtime type name in a Quelle attribute, and ReadXml uses that name to create the matching class
' by reflection before letting it read its own element. The shared Equals compares two groups
' field by field, and Copy returns a new group built from the same four values.
Imports Galnelio.Interface.Elektrik

Namespace Stufe
    Public Class SteckerBuchse
        Implements System.Xml.Serialization.IXmlSerializable


#Region "Membervariablen"
        ''' <summary>
        ''' Either connection may be Nothing; WriteXml then leaves its element out, and ReadXml then
        ''' leaves the field unchanged.
        ''' </summary>
        Private m_buchse As IVerbindung
        Private m_stecker As IVerbindung
        Private m_PereferieID As Integer
        Private m_Anzahl As Integer
#End Region

        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        ''' <summary>
        ''' Element order does not matter here, because each child is matched by its name. Unknown
        ''' elements are skipped. Any exception is only written to the console, so fields read
        ''' before the failure keep their new values and the reader is left wherever it stopped.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Try
                ' A self-closing wrapper has no children, so consuming it leaves every field at
                ' its current value.
                If (reader.IsEmptyElement) Then
                    reader.ReadElementString()
                Else
                    Dim outerXml = reader.LocalName
                    reader.ReadStartElement(outerXml)

                    ' The loop ends at the end tag whose local name matches the wrapper. For that
                    ' to work, each branch must move the reader past the element it handled.
                    Do While Not (reader.LocalName = outerXml And reader.NodeType = System.Xml.XmlNodeType.EndElement)

                        If reader.NodeType = System.Xml.XmlNodeType.Element Then
                            Select Case reader.LocalName
                                Case "Buchse"
                                    Dim knownType As String = reader.GetAttribute("Quelle")
                                    ' Type.GetType can resolve this only if Quelle holds a name it
                                    ' can load, such as the assembly-qualified name that WriteXml
                                    ' writes. An unresolved type or one that does not implement
                                    ' IVerbindung gives Nothing or fails the check, and the
                                    ' element is then skipped.
                                    Dim objectType As Type = Type.GetType(knownType)
                                    If Not objectType Is Nothing AndAlso GetType(IVerbindung).IsAssignableFrom(objectType) Then
                                        ' CreateInstance with no arguments needs a public
                                        ' parameterless constructor on the stored type. The new
                                        ' object then reads the rest of the Buchse element itself.
                                        m_buchse = objectType.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
                                        m_buchse.ReadXml(reader)
                                    Else
                                        reader.Skip()
                                    End If
                                Case "Stecker"
                                    Dim knownType As String = reader.GetAttribute("Quelle")
                                    Dim objectType As Type = Type.GetType(knownType)
                                    If Not objectType Is Nothing AndAlso GetType(IVerbindung).IsAssignableFrom(objectType) Then
                                        m_stecker = objectType.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
                                        m_stecker.ReadXml(reader)
                                    Else
                                        reader.Skip()
                                    End If
                                Case "PereferieId"
                                    m_PereferieID = Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                                Case "Anzahl"
                                    m_Anzahl = Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                                Case Else
                                    reader.Skip()
                            End Select
                        Else
                            ' Text, whitespace and other non-element nodes are stepped over. If
                            ' the stream runs out, the method returns without reading the
                            ' wrapper's end tag.
                            If Not reader.Read() Then
                                Return
                            End If
                        End If

                    Loop

                    reader.ReadEndElement()

                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message + "" + ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Only child elements are written here; the surrounding element is opened and closed by
        ''' the caller. Output order is PereferieId, Anzahl, Buchse, Stecker, which ReadXml accepts
        ''' in any order.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

            writer.WriteElementString("PereferieId", System.Xml.XmlConvert.ToString(m_PereferieID))
            writer.WriteElementString("Anzahl", System.Xml.XmlConvert.ToString(m_Anzahl))
            If Not m_buchse Is Nothing Then
                writer.WriteStartElement("Buchse")
                ' The assembly-qualified name lets ReadXml recreate this same concrete class when
                ' the data is read back.
                writer.WriteAttributeString("Quelle", m_buchse.GetType.AssemblyQualifiedName)
                m_buchse.WriteXml(writer)
                writer.WriteEndElement()
            End If
            If Not m_stecker Is Nothing Then
                writer.WriteStartElement("Stecker")
                writer.WriteAttributeString("Quelle", m_stecker.GetType.AssemblyQualifiedName)
                m_stecker.WriteXml(writer)
                writer.WriteEndElement()
            End If
        End Sub
        ''' <summary>
        ''' Needed for deserialization, which creates the object empty and then calls ReadXml.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' No argument is checked, so either connection may be Nothing.
        ''' </summary>
        Public Sub New(ByVal p_buchse As IVerbindung, p_stecker As IVerbindung, p_pereferieId As Integer, p_Anzahl As Integer)
            MyBase.New()
            m_buchse = p_buchse
            m_stecker = p_stecker
            m_PereferieID = p_pereferieId
            m_Anzahl = p_Anzahl
        End Sub


        ''' <summary>
        ''' Checks run in this order: null-ness of the two groups, then Stecker, then Buchse, then
        ''' ID and quantity. For example, two groups with no plug and no socket, both with ID 3 and
        ''' Anzahl 2, are equal. If one has Anzahl 1 instead, they are not equal. Connections are
        ''' compared with their own Equals method.
        ''' </summary>
        Public Shared Shadows Function Equals(ByVal objA As SteckerBuchse, ByVal objB As SteckerBuchse) As Boolean
            If objA Is Nothing And Not objB Is Nothing Then
                Return False
            ElseIf Not objA Is Nothing And objB Is Nothing Then
                Return False
            ElseIf objA Is Nothing And objB Is Nothing Then
                Return True
            ElseIf Not objA Is Nothing And Not objB Is Nothing Then
                If objA.Stecker Is Nothing And Not objB.Stecker Is Nothing Then
                    Return False
                ElseIf Not objA.Stecker Is Nothing And objB.Stecker Is Nothing Then
                    Return False
                ElseIf objA.Stecker Is Nothing And objB.Stecker Is Nothing Then
                    ' Both plugs missing: the sockets are compared next.
                ElseIf Not objA.Stecker Is Nothing And Not objB.Stecker Is Nothing Then
                    If Not objA.Stecker.Equals(objB.Stecker) Then
                        Return False
                    End If
                End If

                If objA.Buchse Is Nothing And Not objB.Buchse Is Nothing Then
                    Return False
                ElseIf Not objA.Buchse Is Nothing And objB.Buchse Is Nothing Then
                    Return False
                ElseIf objA.Buchse Is Nothing And objB.Buchse Is Nothing Then
                    ' Both sockets missing: the ID and quantity are compared next.
                ElseIf Not objA.Buchse Is Nothing And Not objB.Buchse Is Nothing Then
                    If Not objA.Buchse.Equals(objB.Buchse) Then
                        Return False
                    End If
                End If

                If objA.PereferieID = objB.PereferieID AndAlso objA.Anzahl = objB.Anzahl Then
                    Return True
                End If
                Return False
            End If

            Return False
        End Function

        ''' <summary>
        ''' The copy holds the same Buchse and Stecker references, so changing a connection through
        ''' one group also changes it in the other.
        ''' </summary>
        Public Overridable Function Copy() As SteckerBuchse
            If Me Is Nothing Then Return Nothing
            Return New SteckerBuchse(m_buchse, m_stecker, m_PereferieID, m_Anzahl)


        End Function


#Region "Eigenschaften"


        ''' <summary>
        ''' Setting this to Nothing makes WriteXml leave out the Buchse element.
        ''' </summary>
        Public Property Buchse As IVerbindung
            Get

                Return m_buchse
            End Get
            Set(ByVal value As IVerbindung)

                m_buchse = value

            End Set
        End Property
        ''' <summary>
        ''' Setting this to Nothing makes WriteXml leave out the Stecker element.
        ''' </summary>
        Public Property Stecker As IVerbindung
            Get
                Return m_stecker
            End Get
            Set(ByVal value As IVerbindung)
                m_stecker = value

            End Set
        End Property
        ''' <summary>
        ''' Written and read as the PereferieId element.
        ''' </summary>
        Public Property PereferieID As Integer
            Get
                Return m_PereferieID
            End Get
            Set(ByVal value As Integer)
                m_PereferieID = value
            End Set
        End Property
        ''' <summary>
        ''' Written and read as the Anzahl element, and part of the Equals comparison.
        ''' </summary>
        Public Property Anzahl As Integer
            Get
                Return m_Anzahl
            End Get
            Set(ByVal value As Integer)
                m_Anzahl = value
            End Set
        End Property
#End Region


    End Class

End Namespace
