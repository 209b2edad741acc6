' Holds an optional DC optimizer object together with a count (Anzahl) and stores it as XML.
' WriteXml emits the base data, then a "jg" element that carries the optimizer's
' assembly-qualified type name. ReadXml uses that name to recreate an instance by reflection and
' lets the instance read its own content. Equality and the =/<> operators compare the optimizer
' and Anzahl, and Copy builds a new instance from both.
Imports System.Xml.Serialization
Imports System.Xml
Imports Galnelio.Auslegung.Stufe

Namespace Stufe
''' <summary>
''' Definiert die Stufe mit der Anzahl zu verwendender DC-Optimizer
''' </summary>
Partial Public Class DCOptimierer
    Inherits Base

    ''' <summary>
    ''' Nothing means no optimizer, and WriteXml then writes no "jg" element.
    ''' </summary>
    Private m_DCOptimierer As Galnelio.Interface.Elektrik.IDCOptimierer

    Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
        Return Nothing
    End Function

    Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Try

            Dim sroot As String
            Dim sAss As String
            Dim oType As Type

            ' An empty element is consumed and reading stops, leaving the current optimizer
            ' unchanged.
            If reader.IsEmptyElement Then
                reader.ReadElementString()
                Return
            End If

            sroot = reader.LocalName
            reader.ReadStartElement(sroot)

            ' Loops until the end tag whose local name matches the opening element, dispatching
            ' each child element by name.
            Do While Not (reader.LocalName = sroot And reader.NodeType = System.Xml.XmlNodeType.EndElement)
                If reader.NodeType = XmlNodeType.Element Then

                    Select Case reader.LocalName
                        Case "Base"
                            MyBase.ReadXml(reader)

                        Case "jg"
                            sAss = reader.GetAttribute("Assembly")
                            ' Type.GetType returns Nothing when the name cannot be resolved; such
                            ' elements are skipped below.
                            oType = Type.GetType(sAss)
                            ' These checks ensure the cast and the ReadXml call below cannot fail
                            ' because of the type itself.
                            If oType IsNot Nothing _
                                AndAlso GetType(Galnelio.Interface.Elektrik.IDCOptimierer).IsAssignableFrom(oType) _
                                AndAlso GetType(System.Xml.Serialization.IXmlSerializable).IsAssignableFrom(oType) _
                                AndAlso Not oType.IsAbstract Then
                                ' CreateInstance with no arguments calls the type's parameterless
                                ' constructor.
                                m_DCOptimierer = CType(oType.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), Galnelio.Interface.Elektrik.IDCOptimierer)
                                ' The new instance must read past its own "jg" element, or the
                                ' loop would see the same node again.
                                CType(m_DCOptimierer, System.Xml.Serialization.IXmlSerializable).ReadXml(reader)
                            Else
                                reader.Skip()
                            End If

                        Case Else
                            ' Unknown elements are read as text and discarded; one with child
                            ' elements makes ReadElementString throw, which ends reading in the
                            ' Catch.
                            reader.ReadElementString()

                    End Select
                Else
                    ' Whitespace, text and other non-element nodes are stepped over; if the stream
                    ' ends, the method returns without reading an end tag.
                    If Not reader.Read() Then
                        Exit Sub
                    End If
                End If
            Loop
            reader.ReadEndElement()
        Catch ex As Exception
            ' Im Moment: Ausgabe einer Warnung in der Konsole
            Console.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
            Exit Sub
        End Try
    End Sub

    Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        MyBase.WriteXml(writer)

        If m_DCOptimierer IsNot Nothing Then
            writer.WriteStartElement("jg")
            ' The assembly-qualified name lets Type.GetType in ReadXml find the type even when it
            ' lives in another assembly.
            writer.WriteAttributeString("Assembly", Me.m_DCOptimierer.GetType().AssemblyQualifiedName)
            CType(m_DCOptimierer, System.Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        End If

    End Sub

    ''' <summary>
    ''' Two Nothing values are equal. Two instances whose optimizers are both Nothing compare only
    ''' Anzahl. Otherwise the optimizers' own Equals decides, then Anzahl.
    ''' </summary>
    Public Shared Shadows Function Equals(ByVal objA As DCOptimierer, ByVal objB As DCOptimierer) As Boolean
        If (objA Is Nothing And Not objB Is Nothing) Then
            Return False
        End If
        If (Not objA Is Nothing And objB Is Nothing) Then
            Return False
        End If
        If (objA Is Nothing And objB Is Nothing) Then
            Return True
        End If
        If (objA.Optimierer Is Nothing And Not objB.Optimierer Is Nothing) Then
            Return False
        End If
        If (Not objA.Optimierer Is Nothing And objB.Optimierer Is Nothing) Then
            Return False
        End If
        If (objA.Optimierer Is Nothing And objB.Optimierer Is Nothing) Then
            Return objA.Anzahl = objB.Anzahl
        End If
        If Not objA.Optimierer.Equals(objB.Optimierer) Then
            Return False
        End If
        If (Not objA.Anzahl = objB.Anzahl) Then
            Return False
        End If
        Return True
    End Function 'Equals

    ''' <summary>
    ''' Going through Equals lets "x = Nothing" work without dereferencing x.
    ''' </summary>
    Public Shared Operator =(ByVal objA As DCOptimierer, ByVal objB As DCOptimierer) As Boolean
        Return Equals(objA, objB)
    End Operator

    Public Shared Operator <>(ByVal objA As DCOptimierer, ByVal objB As DCOptimierer) As Boolean
        Return Not Equals(objA, objB)
    End Operator

#Region " Copy "

    Public Shadows Function Copy() As DCOptimierer
        Try
            If Me Is Nothing Then Return Nothing
            Return New DCOptimierer(Me.Optimierer, Me.Anzahl)

        Catch ex As Exception
            ' Im Moment: Ausgabe einer Warnung in der Konsole
            Console.WriteLine("Fehler beim Kopieren: " & ex.Message & vbCrLf & ex.StackTrace)
            ' Callers receive Nothing when construction fails, so they must check the result.
            Return Nothing
        End Try
    End Function

#End Region

    Public Property Optimierer() As Galnelio.Interface.Elektrik.IDCOptimierer
        Get
            Return Me.m_DCOptimierer
        End Get
        Set(ByVal value As Galnelio.Interface.Elektrik.IDCOptimierer)
            Me.m_DCOptimierer = value
        End Set
    End Property

End Class

End Namespace
