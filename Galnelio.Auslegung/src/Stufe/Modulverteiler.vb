' Wraps an electrical module distributor in a serializable stage object that can be compared and
' copied. WriteXml writes the base class content first, then a ReflectionTyp element that carries
' the distributor's concrete type name and its own XML. ReadXml reverses this by creating an
' instance of that type and letting it read the element. Equality and the = / <> operators use the
' wrapped distributor together with Anzahl.
Imports Galnelio.Berechnung
Imports Galnelio.[Interface]
Imports System.Xml
Imports System.Xml.Serialization

Namespace Stufe
    Partial Public Class Modulverteiler
        Inherits Base

        ''' <summary>
        ''' Wrapped distributor, set by ReadXml or the property; when it is Nothing, WriteXml adds
        ''' nothing beyond the base content.
        ''' </summary>
        Private m_Modulverteiler As Galnelio.[Interface].Elektrik.IModulverteiler

#Region "IXmlSerializable Implementierung"
        Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
            Return Nothing
        End Function

        Public Overrides Sub ReadXml(reader As System.Xml.XmlReader)
            Try
                ' An empty element is consumed and the method returns, so the wrapped distributor
                ' keeps its current value.
                Dim isempty As Boolean = reader.IsEmptyElement
                If isempty Then
                    reader.ReadElementString()
                    Return
                End If
                Dim elementName As String = reader.LocalName
                ' The outer element's name is kept so that the loop stops at that element's own
                ' end tag.
                reader.ReadStartElement(elementName)

                'Lesen der primitiven Typen
                While Not (reader.LocalName = elementName And reader.NodeType = System.Xml.XmlNodeType.EndElement)

                    If reader.NodeType = System.Xml.XmlNodeType.Element Then
                        Select Case reader.LocalName
                            Case "Base"
                                ' The base class reads its own child element.
                                MyBase.ReadXml(reader)
                            Case "ReflectionTyp"
                                ' WriteXml stores the assembly-qualified name, which lets
                                ' Type.GetType resolve the type across assemblies.
                                Dim typName As String = reader.GetAttribute("ReflectionTyp")
                                Dim ReflectionTyp As Type = Type.GetType(typName)
                                ' An instance is created only if the type is concrete and
                                ' implements both the distributor interface and IXmlSerializable;
                                ' any other type has its whole element skipped.
                                If ReflectionTyp IsNot Nothing AndAlso Not ReflectionTyp.IsAbstract _
                                    AndAlso GetType(Galnelio.[Interface].Elektrik.IModulverteiler).IsAssignableFrom(ReflectionTyp) _
                                    AndAlso GetType(System.Xml.Serialization.IXmlSerializable).IsAssignableFrom(ReflectionTyp) Then
                                    ' The instance is created through its parameterless
                                    ' constructor and then reads the ReflectionTyp element itself.
                                    m_Modulverteiler = CType(ReflectionTyp.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), Galnelio.[Interface].Elektrik.IModulverteiler)
                                    CType(m_Modulverteiler, System.Xml.Serialization.IXmlSerializable).ReadXml(reader)
                                Else
                                    reader.Skip()
                                End If
                            Case Else
                                ' Any other child element is read as a string and discarded.
                                reader.ReadElementString()
                        End Select
                    Else
                        'Zeiger auf nächsten Start oder Ende setzen
                        If Not reader.Read Then Return
                    End If
                End While
                ' Consumes the outer end tag that ended the loop.
                reader.ReadEndElement()

            Catch ex As Exception
                ' Exceptions are only written to the console, so a partly read object is left as
                ' it is.
                Console.WriteLine(ex.Message & " " & ex.StackTrace)
            End Try
        End Sub

        Public Overrides Sub WriteXml(writer As System.Xml.XmlWriter)
            'Basisklasse
            MyBase.WriteXml(writer)
            ' With no distributor, only the base content is written, and reading it back leaves
            ' the field Nothing.
            If m_Modulverteiler Is Nothing Then Return
            writer.WriteStartElement("ReflectionTyp")
            writer.WriteAttributeString("ReflectionTyp", CType(m_Modulverteiler, Object).GetType.AssemblyQualifiedName)
            CType(m_Modulverteiler, System.Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        End Sub
#End Region

#Region "Comparison"
        'Für Vergleiche
        Public Overloads Shared Function Equals(objA As Modulverteiler, objB As Modulverteiler) As Boolean
            ' Two Nothing references are equal, and exactly one Nothing is unequal.
            If objA Is Nothing And Not objB Is Nothing Then
                Return False
            End If
            If Not objA Is Nothing And objB Is Nothing Then
                Return False
            End If
            If objA Is Nothing And objB Is Nothing Then
                Return True
            End If
            If objA.Modulverteiler Is Nothing And Not objB.Modulverteiler Is Nothing Then
                Return False
            End If
            If Not objA.Modulverteiler Is Nothing And objB.Modulverteiler Is Nothing Then
                Return False
            End If
            ' If neither side has a distributor, only Anzahl decides equality.
            If objA.Modulverteiler Is Nothing And objB.Modulverteiler Is Nothing Then
                Return objA.Anzahl = objB.Anzahl
            End If
            ' Uses the distributor's own Equals.
            If Not objA.Modulverteiler.Equals(objB.Modulverteiler) Then
                Return False
            End If
            'Basisklasse
            If objA.Anzahl <> objB.Anzahl Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The operators route to the shared Equals, so Nothing operands give a result instead of
        ''' throwing.
        ''' </summary>
        Public Shared Operator =(objA As Modulverteiler, objB As Modulverteiler) As Boolean
            Return Stufe.Modulverteiler.Equals(objA, objB)
        End Operator

        Public Shared Operator <>(objA As Modulverteiler, objB As Modulverteiler) As Boolean
            Return Not Stufe.Modulverteiler.Equals(objA, objB)
        End Operator
#End Region

        Public Shadows Function Copy() As Modulverteiler
            Try
                If Me Is Nothing Then Return Nothing

                ' The new object gets the current distributor reference and Anzahl through the
                ' constructor.
                Dim p As New Modulverteiler(Me.Modulverteiler, Me.Anzahl)

                Return p
            Catch ex As Exception
                ' On failure, the message goes to the console and Nothing is returned.
                Console.WriteLine("Pumpe:Copy" & ex.Message & " " & ex.StackTrace)
                Return Nothing
            End Try
        End Function

#Region "Properties"
        ''' <summary>
        ''' Exposes the field that Equals compares and that ReadXml fills.
        ''' </summary>
        Public Property Modulverteiler() As Galnelio.[Interface].Elektrik.IModulverteiler
            Get
                Return Me.m_Modulverteiler
            End Get
            Set(value As Galnelio.[Interface].Elektrik.IModulverteiler)
                Me.m_Modulverteiler = value
            End Set
        End Property
#End Region

    End Class
End Namespace
