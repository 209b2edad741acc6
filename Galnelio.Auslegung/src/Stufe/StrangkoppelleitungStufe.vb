' Holds an optional Strangkoppelleitung data list on top of the Base content and handles its XML
' round trip, value comparison and copying. WriteXml writes the base content first, then the list
' inside an element named by the description of Feldname.CSVString. ReadXml accepts that element
' and a Base child in any order inside its wrapper. The list field may be Nothing, and each method
' handles that case. Equality compares the list and Anzahl, and Copy puts a copy of the list into
' a new instance.
Imports System.Xml
Imports System.Xml.Schema
Imports Galnelio.Typ

Namespace Stufe

    Partial Public Class StrangkoppelleitungStufe
        Inherits Base

        ''' <summary>
        ''' Stays Nothing until it is assigned or read from XML, and while it is Nothing WriteXml
        ''' writes no list element.
        ''' </summary>
        Private m_StrangkoppelleitungDataList As Stufe.Strangkoppelleitung.DataList

        Public Property StrangkoppelleitungDataList As Stufe.Strangkoppelleitung.DataList
            Get
                Return m_StrangkoppelleitungDataList
            End Get
            Set(value As Stufe.Strangkoppelleitung.DataList)
                m_StrangkoppelleitungDataList = value
            End Set
        End Property

        Public Sub New()
        End Sub

#Region "Xml"
        Public Overrides Function GetSchema() As XmlSchema
            Return Nothing
        End Function

        Public Overrides Sub ReadXml(reader As XmlReader)

            Try
                ' A self-closing element has no children, so it is consumed and the current list
                ' is left as it is.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Exit Sub
                End If

                Dim l_strName As String
                Dim l_strValue As String

                l_strName = reader.LocalName

                ' The wrapper's name is kept so that the loop stops at the wrapper's own end tag
                ' and not at a child's end tag.
                reader.ReadStartElement(l_strName)

                While Not (reader.LocalName = l_strName And reader.NodeType = System.Xml.XmlNodeType.EndElement)

                    If reader.NodeType = System.Xml.XmlNodeType.Element Then

                        l_strValue = reader.LocalName

                        If l_strValue = "Base" Then

                            MyBase.ReadXml(reader)

                        ElseIf l_strValue = Typ.EnumHelper.GetDescription(Typ.Feldname.CSVString) Then

                            ' A fresh list replaces any existing one, so if the element appears
                            ' more than once, only the last one read is kept.
                            m_StrangkoppelleitungDataList = New Stufe.Strangkoppelleitung.DataList()

                            m_StrangkoppelleitungDataList.ReadXml(reader)

                        Else

                            ' Elements with any other name are consumed and ignored.
                            reader.ReadElementString()

                        End If

                    Else

                        ' Text, whitespace and other non-element nodes are stepped over, and at
                        ' the end of input the method returns without reading an end tag.
                        If Not reader.Read() Then
                            Exit Sub
                        End If

                    End If

                End While

                reader.ReadEndElement()

            Catch ex As Exception

                ' Read errors are written to the console and then rethrown to the caller.
                Console.WriteLine(ex.Message + "\n" + ex.StackTrace)
                Throw

            End Try

        End Sub

        Public Overrides Sub WriteXml(writer As XmlWriter)

            MyBase.WriteXml(writer)

            If Not m_StrangkoppelleitungDataList Is Nothing Then

                writer.WriteStartElement(Typ.EnumHelper.GetDescription(Typ.Feldname.CSVString))

                m_StrangkoppelleitungDataList.WriteXml(writer)

                writer.WriteEndElement()

            End If

        End Sub
#End Region

        ''' <summary>
        ''' Two Nothing instances are equal, and one Nothing against an instance is not. If both
        ''' lists are Nothing, only Anzahl decides; otherwise the lists must match by
        ''' DataList.Equals and then Anzahl must match. Example: both lists Nothing with Anzahl 3
        ''' and 3 gives True.
        ''' </summary>
        Public Overloads Shared Function Equals(p_objA As StrangkoppelleitungStufe, p_objB As StrangkoppelleitungStufe) As Boolean

            If p_objA Is Nothing AndAlso p_objB IsNot Nothing Then
                Return False
            End If

            If p_objA IsNot Nothing AndAlso p_objB Is Nothing Then
                Return False
            End If

            If p_objA Is Nothing AndAlso p_objB Is Nothing Then
                Return True
            End If

            If p_objA.StrangkoppelleitungDataList Is Nothing AndAlso p_objB.StrangkoppelleitungDataList IsNot Nothing Then
                Return False
            End If

            If p_objA.StrangkoppelleitungDataList IsNot Nothing AndAlso p_objB.StrangkoppelleitungDataList Is Nothing Then
                Return False
            End If

            If p_objA.StrangkoppelleitungDataList Is Nothing AndAlso p_objB.StrangkoppelleitungDataList Is Nothing Then
                Return p_objA.Anzahl = p_objB.Anzahl
            End If

            If Not Stufe.Strangkoppelleitung.DataList.Equals(p_objA.StrangkoppelleitungDataList, p_objB.StrangkoppelleitungDataList) Then
                Return False
            End If

            If p_objA.Anzahl <> p_objB.Anzahl Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Goes through the shared Equals, so a Nothing operand is handled by its null checks.
        ''' </summary>
        Public Shared Operator =(p_objA As StrangkoppelleitungStufe, p_objB As StrangkoppelleitungStufe) As Boolean
            Return Equals(p_objA, p_objB)
        End Operator

        Public Shared Operator <>(p_objA As StrangkoppelleitungStufe, p_objB As StrangkoppelleitungStufe) As Boolean
            Return Not Equals(p_objA, p_objB)
        End Operator

        Public Shadows Function Copy() As StrangkoppelleitungStufe

            Try

                If Me Is Nothing Then

                    Return Nothing

                End If

                ' The new instance gets the result of the list's own Copy, and a Nothing list
                ' stays Nothing.
                Return New StrangkoppelleitungStufe(If(m_StrangkoppelleitungDataList Is Nothing, Nothing, m_StrangkoppelleitungDataList.Copy()))

            Catch ex As Exception

                ' Unlike ReadXml, a failure here is logged and returned as Nothing instead of
                ' being rethrown.
                Console.WriteLine(ex.Message + "\n" + ex.StackTrace)
                Return Nothing

            End Try

        End Function

    End Class

End Namespace
