' Serializes, compares and copies a stage that holds one IFreischalter as its Reduzierer. WriteXml
' writes the base data, then (if a Freischalter is set) a CLASS_NAME_ELEMENT element carrying its
' assembly-qualified type name. ReadXml walks the child elements back, handing "Base" to the base
' class and rebuilding the Freischalter from the stored type name. The field m_Reduzierer is the
' only state added here and is reached through the Freischalter property, which Equals and Copy
' use together with the base Anzahl value.
Imports System.Xml
Imports System.Xml.Schema
Imports Galnelio.Auslegung.Stufe.Base
Imports Galnelio.Interface.Elektrik


Namespace Stufe
    ''' <summary>
    ''' Stufe mit einem Freischalter als Reduzierer
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class Reduzierer
        Inherits Galnelio.Auslegung.Stufe.Base

        ''' <summary>
        ''' Holds the Freischalter; Nothing means none is set, and WriteXml then writes no element
        ''' for it.
        ''' </summary>
        Private m_Reduzierer As IFreischalter

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region


#Region "IXmlSerializable Members"

        Public Overrides Function GetSchema() As XmlSchema
            ' Null, da das Schema weitergegeben werden kann: 
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the object data from the XML representation.
        ''' </summary>
        ''' <param name="reader">
        ''' The XmlReader stream from which the object is deserialized.
        ''' </param>
        ''' <remarks></remarks>
        Public Overrides Sub ReadXml(ByVal reader As XmlReader)

            Dim iName As String
            Dim iDataType As Type
            Dim iTypName As String
            Dim iTypTmp As String

            Try

                ' A self-closing element has no children, so it is consumed whole and the object
                ' keeps its current values.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Return
                End If

                iName = CStr(reader.LocalName)

                ' The element's own name is kept so the loop below stops only at its matching end
                ' tag, not at the end tags of nested children.
                reader.ReadStartElement(iName)    ' from Reduzierer

                Do While (reader.LocalName <> iName) Or (reader.NodeType <> XmlNodeType.EndElement)
                    If reader.NodeType = XmlNodeType.Element Then
                        iTypName = CStr(reader.LocalName)
                        If iTypName = "Base" Then
                            ' Data inside a Base child is handed to the base class's ReadXml.
                            MyBase.ReadXml(reader)
                        ElseIf iTypName = CLASS_NAME_ELEMENT Then
                            iTypTmp = reader.GetAttribute(KST_DATA_TYPE)
                            ' The attribute holds the type name WriteXml stored; Type.GetType
                            ' returns Nothing if it cannot resolve it, which the check below
                            ' handles.
                            iDataType = Type.GetType(iTypTmp)

                            ' Only concrete classes implementing IFreischalter are created;
                            ' anything else is skipped together with its whole subtree.
                            If iDataType IsNot Nothing AndAlso GetType(IFreischalter).IsAssignableFrom(iDataType) AndAlso
                               iDataType.IsClass AndAlso Not iDataType.IsAbstract Then
                                ' InvokeMember with CreateInstance calls the type's public
                                ' parameterless constructor, so each Freischalter type read here
                                ' needs one.
                                m_Reduzierer = CType(iDataType.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), IFreischalter)
                                m_Reduzierer.ReadXml(reader)      ' from Reduzierer
                            Else
                                reader.Skip()
                            End If
                        Else
                            ' ignore everything else
                            reader.ReadElementString()
                        End If
                    Else
                        ' Non-element nodes such as whitespace or text are stepped over; Read
                        ' returns False at the end of input, and the method then leaves without
                        ' reading an end tag.
                        If Not reader.Read() Then
                            ' Exit in case of malformed XML. 
                            Exit Sub
                        End If
                    End If
                Loop

                reader.ReadEndElement() ' from Reduzierer

            Catch ex As Exception
                ' Any exception is written to the console and not rethrown, so the caller keeps
                ' whatever was read before the failure.
                Console.WriteLine(ex.Message + vbCrLf + ex.StackTrace)

            End Try

        End Sub

        ''' <summary>
        ''' Writes the object data as XML.
        ''' </summary>
        ''' <param name="writer">
        ''' The XmlWriter stream to which the object is serialized.
        ''' </param>
        ''' <remarks></remarks>
        Public Overrides Sub WriteXml(ByVal writer As XmlWriter)

            MyBase.WriteXml(writer)

            ' With no Freischalter nothing is written, and ReadXml then leaves the field as it
            ' was.
            If m_Reduzierer Is Nothing Then
            Else
                writer.WriteStartElement(CLASS_NAME_ELEMENT)    ' from Reduzierer
                ' The assembly-qualified name lets Type.GetType in ReadXml find the type even when
                ' it lives in another assembly.
                writer.WriteAttributeString(KST_DATA_TYPE, m_Reduzierer.GetType().AssemblyQualifiedName)
                m_Reduzierer.WriteXml(writer)  ' from Reduzierer
                writer.WriteEndElement() ' from Reduzierer
            End If

        End Sub

#End Region

#Region "ReadonlyMember"

        Public Property Freischalter As IFreischalter
            Get
                Return m_Reduzierer
            End Get
            Set(ByVal value As IFreischalter)
                m_Reduzierer = value
            End Set
        End Property

#End Region

#Region "Equals"

        Public Shared Overloads Function Equals(ByVal p_objA As Galnelio.Auslegung.Stufe.Reduzierer,
                                                ByVal p_objB As Galnelio.Auslegung.Stufe.Reduzierer) As Boolean

            ' One argument Nothing and the other not gives False, and both Nothing gives True, so
            ' the = and <> operators can take Nothing on either side.
            If (p_objA Is Nothing And Not p_objB Is Nothing) Or
               (Not p_objA Is Nothing And p_objB Is Nothing) Then
                Return False
            End If

            If (p_objA Is Nothing And p_objB Is Nothing) Then
                Return True
            End If

            If (p_objA.Freischalter Is Nothing And Not p_objB.Freischalter Is Nothing) Or
               (Not p_objA.Freischalter Is Nothing And p_objB.Freischalter Is Nothing) Then
                Return False
            End If

            ' With both Freischalter Nothing only Anzahl decides: two such stages with Anzahl 3
            ' and 3 are equal, 3 and 4 are not.
            If (p_objA.Freischalter Is Nothing And p_objB.Freischalter Is Nothing) Then
                Return p_objA.Anzahl = p_objB.Anzahl
            Else
                ' Otherwise the Freischalter's own Equals is checked first, and Anzahl is compared
                ' only if it passes.
                If (p_objA.Freischalter.Equals(p_objB.Freischalter) = False) Then Return False
            End If

            If (p_objA.Anzahl <> p_objB.Anzahl) Then Return False

            Return True

        End Function

        Public Shared Overloads Operator =(ByVal objA As Galnelio.Auslegung.Stufe.Reduzierer,
                                           ByVal objB As Galnelio.Auslegung.Stufe.Reduzierer) As Boolean

            Return Equals(objA, objB)

        End Operator

        Public Shared Overloads Operator <>(ByVal objA As Galnelio.Auslegung.Stufe.Reduzierer,
                                            ByVal objB As Galnelio.Auslegung.Stufe.Reduzierer) As Boolean

            Return (Not Equals(objA, objB))

        End Operator

        Public Overloads Function Copy() As Galnelio.Auslegung.Stufe.Reduzierer

            Try
                If Me Is Nothing Then
                    Return Nothing
                End If

                ' The new stage is built from this stage's Freischalter and Anzahl through the
                ' two-argument constructor.
                Return New Galnelio.Auslegung.Stufe.Reduzierer(Me.Freischalter, Me.Anzahl)

            Catch ex As Exception
                Console.WriteLine("ObjektEqual Copy " + ex.Message + vbCrLf + ex.StackTrace)
                Return Nothing
            End Try

        End Function

#End Region

    End Class


End Namespace
