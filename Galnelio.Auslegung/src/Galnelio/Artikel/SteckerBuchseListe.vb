' Holds an array of Stufe.SteckerBuchse entries and reads and writes it as XML through
' IXmlSerializable. WriteXml emits a SteckerBuchseListe element with a count attribute and one
' SteckerBuchse child per entry. ReadXml expects that element inside an outer wrapper, sizes its
' array from count and fills it in document order. addSteckerBuchsen merges entries that share a
' PereferieID by summing Anzahl. A Nothing array stands for the empty list in every member.
Imports Galnelio.Auslegung
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace Global.Galnelio.Artikel

    Public Class SteckerBuchseListe
        Implements IXmlSerializable


        ''' <summary>
        ''' The single store for the list; Nothing means empty, and the array is grown one slot at a
        ''' time with ReDim Preserve instead of keeping spare capacity.
        ''' </summary>
        Public m_arrSteckerBuchseListe As Galnelio.Auslegung.Stufe.SteckerBuchse()
        ''' <summary>
        ''' The XML layout is defined only by ReadXml and WriteXml, so no schema is supplied.
        ''' </summary>
        Public Function GetSchema() As XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Dim rootName As String
            Dim elem As Galnelio.Auslegung.Stufe.SteckerBuchse
            Dim i As Integer
            Dim anz As Integer
            Dim tmp As Galnelio.Auslegung.Stufe.SteckerBuchse()
            Dim listName As String
            Dim name As String

            Try
                ' An empty outer element carries no list, so it is consumed and the field is left
                ' untouched.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Return
                End If
                ' The outer element's name is remembered so the loop below can recognise the end
                ' tag that finishes the read, whatever name the caller used.
                rootName = reader.LocalName
                reader.ReadStartElement(rootName)

                Do
                    If reader.LocalName = rootName And reader.NodeType = XmlNodeType.EndElement Then
                        reader.ReadEndElement()
                        Return
                    End If

                    If reader.NodeType = XmlNodeType.Element Then
                        name = reader.LocalName

                        ' Only the inner SteckerBuchseListe element carries data; any other
                        ' element at this level is skipped whole.
                        If name = "SteckerBuchseListe" Then
                            ' count fixes the array size before any child is read. For example,
                            ' count="3" gives indexes 0 to 2, and if fewer SteckerBuchse children
                            ' follow, the later slots stay Nothing. count="0" gives a zero-length
                            ' array, not Nothing.
                            anz = XmlConvert.ToInt32(reader.GetAttribute("count"))

                            tmp = New Galnelio.Auslegung.Stufe.SteckerBuchse(anz - 1) {}

                            If reader.IsEmptyElement Then
                                reader.ReadElementString()
                                m_arrSteckerBuchseListe = tmp
                                Return
                            End If

                            i = 0
                            listName = reader.LocalName
                            reader.ReadStartElement(listName)

                            Do
                                ' The inner loop stops at the list's own end tag; ReadEndElement
                                ' below consumes it and the outer loop then looks for the root end
                                ' tag.
                                If reader.LocalName = listName And reader.NodeType = XmlNodeType.EndElement Then
                                    Exit Do
                                End If

                                If reader.NodeType = XmlNodeType.Element Then
                                    If reader.LocalName = "SteckerBuchse" Then
                                        ' Each child is handed to a fresh SteckerBuchse's ReadXml,
                                        ' which has to move the reader past that child. i counts
                                        ' the children in document order.
                                        elem = New Galnelio.Auslegung.Stufe.SteckerBuchse()

                                        elem.ReadXml(reader)

                                        tmp(i) = elem
                                        i = (i + 1)
                                    Else
                                        reader.Skip()
                                    End If
                                ElseIf Not reader.Read() Then
                                    Exit Do
                                End If
                            Loop

                            reader.ReadEndElement()

                            m_arrSteckerBuchseListe = tmp
                        Else
                            reader.Skip()
                        End If
                    ElseIf Not reader.Read() Then
                        Return
                    End If
                Loop

            Catch ex As System.Exception
                ' A failed read is written to the console and passed on to the caller. The list
                ' keeps what it held before, because it is only assigned after the read completes.
                Console.WriteLine("[ERROR]: " & ex.Message & " - " & ex.StackTrace)
                Throw

            End Try
        End Sub

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            writer.WriteStartElement("SteckerBuchseListe")
            ' count is the number of entries, or 0 for a Nothing list; with three entries UBound
            ' gives 2, so 2 + 1 = 3. ReadXml uses this value to size its array.
            writer.WriteAttributeString("count", (If(m_arrSteckerBuchseListe Is Nothing, 0, UBound(m_arrSteckerBuchseListe, 1) + 1)).ToString)

            ' An empty array stands in for Nothing here, so a Nothing list writes only the element
            ' with count="0".
            For Each elem_2 As Galnelio.Auslegung.Stufe.SteckerBuchse In If(m_arrSteckerBuchseListe, New Galnelio.Auslegung.Stufe.SteckerBuchse() {})
                writer.WriteStartElement("SteckerBuchse")
                ' Each entry writes its own content inside a SteckerBuchse wrapper, which is the
                ' name ReadXml matches on.
                elem_2.WriteXml(writer)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End Sub

        Public Sub New()
            ' Starts from a Nothing array, the empty state that all members check for.
            Me.Clear()

            m_arrSteckerBuchseListe = Nothing

        End Sub

        Public Function Copy() As SteckerBuchseListe

            ' The new list starts empty and each element of this list is appended in turn, so
            ' three elements produce arrays of length 1, 2 and 3. The elements are placed by
            ' assignment without any copy call on them.
            Dim tmp As New SteckerBuchseListe

            With tmp
                If Me.m_arrSteckerBuchseListe IsNot Nothing Then
                    For Each s As Galnelio.Auslegung.Stufe.SteckerBuchse In Me.m_arrSteckerBuchseListe

                        If .m_arrSteckerBuchseListe IsNot Nothing Then

                            ReDim Preserve .m_arrSteckerBuchseListe(.m_arrSteckerBuchseListe.GetLength(0))

                            .m_arrSteckerBuchseListe(.m_arrSteckerBuchseListe.GetLength(0) - 1) = s
                        Else
                            Dim arr As Galnelio.Auslegung.Stufe.SteckerBuchse() = {s}

                            .m_arrSteckerBuchseListe = arr
                        End If

                    Next
                End If
            End With

            Return tmp

        End Function

        Public Shared Overloads Function Equals(ByVal objA As SteckerBuchseListe, ByVal objB As SteckerBuchseListe) As Boolean


            ' Two Nothing references count as equal, while one Nothing against a list does not.
            If objA Is Nothing And Not objB Is Nothing Then
                Return False
            End If

            If Not objA Is Nothing And objB Is Nothing Then
                Return False
            End If

            If objA Is Nothing And objB Is Nothing Then
                Return True
            End If

            ' The same rule applies to the arrays, so a Nothing array and a zero-length array are
            ' unequal even though both give getLength 0.
            If objA.m_arrSteckerBuchseListe Is Nothing And Not objB.m_arrSteckerBuchseListe Is Nothing Then
                Return False
            End If

            If Not objA.m_arrSteckerBuchseListe Is Nothing And objB.m_arrSteckerBuchseListe Is Nothing Then
                Return False
            End If

            If objA.m_arrSteckerBuchseListe Is Nothing And objB.m_arrSteckerBuchseListe Is Nothing Then
                Return True
            End If

            If Not objA.m_arrSteckerBuchseListe.GetLength(0) = objB.m_arrSteckerBuchseListe.GetLength(0) Then
                Return False
            End If

            ' Entries are compared pairwise by position through SteckerBuchse.Equals, so the same
            ' entries in a different order make the lists unequal.
            For i As Integer = 0 To objA.m_arrSteckerBuchseListe.GetLength(0) - 1
                If Not Galnelio.Auslegung.Stufe.SteckerBuchse.Equals(objA.m_arrSteckerBuchseListe(i), objB.m_arrSteckerBuchseListe(i)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Public Function getLength() As Integer
            If m_arrSteckerBuchseListe Is Nothing Then
                Return 0
            End If
            Return m_arrSteckerBuchseListe.GetLength(0)
        End Function


        ''' <summary>
        ''' A new entry whose PereferieID already exists is folded into the existing one by adding
        ''' Anzahl; for example, Anzahl 2 plus 3 leaves one entry with Anzahl 5 and the array length
        ''' unchanged. Otherwise the entry is appended. The function returns True on every path.
        ''' </summary>
        Public Function addSteckerBuchsen(ByVal p_NeueSteckerBuchsen As Galnelio.Auslegung.Stufe.SteckerBuchse) As Boolean


            If m_arrSteckerBuchseListe Is Nothing Then
                Dim arr As Galnelio.Auslegung.Stufe.SteckerBuchse() = {p_NeueSteckerBuchsen}

                m_arrSteckerBuchseListe = arr
            Else
                Dim i As Integer

                For i = 0 To m_arrSteckerBuchseListe.GetLength(0) - 1

                    ' The search starts at index 0, and only the first entry with a matching ID
                    ' receives the sum.
                    If m_arrSteckerBuchseListe(i).PereferieID = p_NeueSteckerBuchsen.PereferieID Then

                        m_arrSteckerBuchseListe(i).Anzahl += p_NeueSteckerBuchsen.Anzahl

                        Return True
                    End If
                Next
                ' Using the current length as the new upper bound adds exactly one slot, which the
                ' next line fills.
                ReDim Preserve m_arrSteckerBuchseListe(m_arrSteckerBuchseListe.GetLength(0))
                m_arrSteckerBuchseListe(m_arrSteckerBuchseListe.GetLength(0) - 1) = p_NeueSteckerBuchsen
            End If
            Return True
        End Function

        ''' <summary>
        ''' The array itself is returned, not a copy, so changes made through the result affect this
        ''' list; the result is Nothing when the list is empty.
        ''' </summary>
        Public Function getSteckerBuchseListe() As Galnelio.Auslegung.Stufe.SteckerBuchse()
            If Not m_arrSteckerBuchseListe Is Nothing Then
                Return m_arrSteckerBuchseListe
            End If
            Return Nothing
        End Function

        Public Function getSteckerBuchse(ByVal index As Integer) As Galnelio.Auslegung.Stufe.SteckerBuchse

            If Not m_arrSteckerBuchseListe Is Nothing Then
                ' An index at or past the end gives Nothing instead of an exception.
                If m_arrSteckerBuchseListe.Length > index Then
                    Return m_arrSteckerBuchseListe(index)
                End If
            End If
            Return Nothing
        End Function

        Public Function addVerkableungStrecke(ByVal p_neueStrecke As Galnelio.Auslegung.Stufe.SteckerBuchse) As Boolean

            ' Uses the same PereferieID merge as addSteckerBuchsen.
            Return Me.addSteckerBuchsen(p_neueStrecke)

        End Function


        Public Sub Clear()
            ' The list ends as Nothing, the empty state, so getLength returns 0 afterwards.
            ReDim Preserve m_arrSteckerBuchseListe(0)
            m_arrSteckerBuchseListe = Nothing
        End Sub

    End Class

End Namespace
