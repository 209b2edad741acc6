' Holds an array of StreckeList entries that grows one slot at a time and can be read from and
' written to XML. addStreckeliste is the single path for adding entries: it stores copies,
' replaces an entry with the same start and end index, and appends otherwise. Copy builds the new
' instance through that same method. WriteXml emits a StreckeListeArray element with a Count
' attribute and one wrapped element per entry, and ReadXml expects that shape inside the element
' the reader is positioned on. A field value of Nothing means no entries, and getLength reports it
' as -1.
Option Explicit On

Imports Galnelio.Typ
Imports System.Xml

Namespace Verkabelung
''' <summary>Klasse welche unterschiedliche Energieerzeugung Strecke enthält </summary>
''' <version>$Revision$</version> 
    Public Class StreckeListeArray
        Implements System.Xml.Serialization.IXmlSerializable

        ''' <summary>
        ''' The field is public, so callers may replace or modify it directly; Nothing is the empty
        ''' state that every method checks for.
        ''' </summary>
        Public m_arrVerkableungStreckeListeArr() As StreckeList

        ''' <summary>Konstruktor</summary>
        Public Sub New()
            MyBase.New()

            m_arrVerkableungStreckeListeArr = Nothing
        End Sub

        ''' <value>Gets the XML schema.</value>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        ''' <param name="reader">XmlReader</param>
        Public Sub ReadXml(ByVal reader As XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Try
                Dim strArrayName As String = reader.LocalName
                Dim strElementName As String
                Dim strListName As String
                Dim intIndex As Integer
                Dim intUpperBound As Integer
                Dim auslegungstreckenListe As StreckeList
                Dim auslegungstreckenlisteArray() As StreckeList

                reader.ReadStartElement(strArrayName)

                ' Scans the outer element, whose name was taken from the reader's current element,
                ' until its own end tag; child elements other than StreckeListeArray are skipped
                ' through ReadElementString.
                While Not (reader.LocalName = strArrayName And reader.NodeType = XmlNodeType.EndElement)
                    If reader.NodeType = XmlNodeType.Element Then
                        strElementName = reader.LocalName
                        If strElementName = "StreckeListeArray" Then
                            'daten aus xml datei lesen
                            intUpperBound = XmlConvert.ToInt32(reader.GetAttribute("Count"))
                            ' The array is sized from the Count attribute, so Count 3 gives bounds
                            ' 0 to 2, and entries not filled by item elements stay Nothing.
                            ReDim auslegungstreckenlisteArray(intUpperBound - 1)

                            ' A self-closing StreckeListeArray has no items, so the field receives
                            ' the array of Count empty slots and scanning continues.
                            If reader.IsEmptyElement Then
                                reader.ReadElementString()
                                m_arrVerkableungStreckeListeArr = auslegungstreckenlisteArray
                                Continue While
                            End If

                            intIndex = 0
                            strListName = reader.LocalName
                            reader.ReadStartElement(strListName)

                            ' Only item elements with the name WriteXml uses are parsed; the loop
                            ' advances with Read on every other node, so moving past an item
                            ' element depends on StreckeList.ReadXml moving the reader.
                            While Not (reader.LocalName = strListName And reader.NodeType = XmlNodeType.EndElement)
                                If reader.NodeType = XmlNodeType.Element Then
                                    If reader.LocalName = "UNREADABLE_ITEM_ELEMENT" Then
                                        auslegungstreckenListe = New StreckeList
                                        auslegungstreckenListe.ReadXml(reader)
                                        ' Entries are stored in document order, so the n-th item
                                        ' element fills slot n-1.
                                        auslegungstreckenlisteArray(intIndex) = auslegungstreckenListe
                                        intIndex = intIndex + 1
                                    Else
                                        reader.Read()
                                    End If
                                ElseIf Not reader.Read() Then
                                    Exit While
                                End If
                            End While

                            reader.ReadEndElement()
                            m_arrVerkableungStreckeListeArr = auslegungstreckenlisteArray
                        Else
                            reader.ReadElementString()
                        End If
                    ElseIf Not reader.Read() Then
                        ' When the stream ends early, the method returns without consuming the
                        ' outer end tag.
                        Exit Sub
                    End If
                End While

                reader.ReadEndElement()
            Catch ex As Exception
                ' Any failure is only printed to the console, and the field keeps whatever array
                ' was assigned before the exception.
                Console.WriteLine("Reader: Message:" & ex.Message & "StackTrace: " & ex.StackTrace)
            End Try
        End Sub

        ''' <param name="writer">XmlWriter</param>
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

            writer.WriteStartElement("StreckeListeArray")
            ' Count is written as getLength, so an instance with a field of Nothing writes Count
            ' -1 and no items.
            writer.WriteAttributeString("Count", getLength().ToString())

            Dim auslegungstreckenlisteArray() As StreckeList = m_arrVerkableungStreckeListeArr
            Dim intIndex As Integer = 0

            While auslegungstreckenlisteArray IsNot Nothing AndAlso intIndex < auslegungstreckenlisteArray.Length
                Dim auslegungstreckenListe As StreckeList = auslegungstreckenlisteArray(intIndex)
                writer.WriteStartElement("UNREADABLE_ITEM_ELEMENT")
                auslegungstreckenListe.WriteXml(writer)
                writer.WriteEndElement()
                intIndex = intIndex + 1
            End While
            writer.WriteEndElement()

        End Sub

        ''' <value>Gets the length of the array.</value>
        Public Function getLength() As Integer
            If m_arrVerkableungStreckeListeArr Is Nothing Then
                ' -1 separates "never filled" from an empty array, which returns 0.
                Return -1
            End If
            Return m_arrVerkableungStreckeListeArr.GetLength(0)
        End Function

        ''' <param name="p_neueStreckenliste">Streckenliste welche neu in StreckeArray aufgenommen werden soll</param>
        ''' <summary>Methode zum hinzufügen einer Kabelstrecke</summary>
        Public Function addStreckeliste(ByVal p_neueStreckenliste As StreckeList) As Boolean
            If m_arrVerkableungStreckeListeArr Is Nothing Then
                m_arrVerkableungStreckeListeArr = New StreckeList() {p_neueStreckenliste.Copy}
            Else
                Dim lowerBound As Integer = 0
                Dim upperBound As Integer = m_arrVerkableungStreckeListeArr.GetLength(0) - 1
                For index As Integer = lowerBound To upperBound
                    ' For entries with index pairs (1,3) and (4,6), adding a list with pair (4,6)
                    ' and different content replaces slot 1, and adding a list with pair (7,9)
                    ' appends it.
                    If m_arrVerkableungStreckeListeArr(index).StartIndex = p_neueStreckenliste.StartIndex Then
                        If m_arrVerkableungStreckeListeArr(index).EndIndex = p_neueStreckenliste.EndIndex Then
                            If StreckeList.Equals(m_arrVerkableungStreckeListeArr(index), p_neueStreckenliste) Then Return False
                            m_arrVerkableungStreckeListeArr(index) = p_neueStreckenliste.Copy
                            Return True
                        End If
                    End If
                Next
                ' ReDim Preserve with the old length as the new upper bound grows the array by
                ' one, so length 2 becomes 3, and the new last slot receives the copy.
                ReDim Preserve m_arrVerkableungStreckeListeArr(m_arrVerkableungStreckeListeArr.GetLength(0))
                m_arrVerkableungStreckeListeArr(m_arrVerkableungStreckeListeArr.GetLength(0) - 1) = p_neueStreckenliste.Copy
            End If
            Return True
        End Function

        ''' <value>Gets the m_arrVerkableungStreckeListeArr.</value>
        Public Function getkabelstreckenlistenarr() As StreckeList()
            ' Returns the internal array itself, so changes the caller makes to its slots show up
            ' in this instance.
            Return m_arrVerkableungStreckeListeArr
        End Function

        ''' <summary>
        ''' Returns the first entry whose StartIndex matches, as the stored object rather than a
        ''' copy, or Nothing when there is no array or no match.
        ''' </summary>
        Public Function getKabelStreckenMitStartIndex(ByVal p_Startindex As Integer) As StreckeList
            If m_arrVerkableungStreckeListeArr Is Nothing Then Return Nothing
            For index As Integer = 0 To m_arrVerkableungStreckeListeArr.Length - 1
                If m_arrVerkableungStreckeListeArr(index).StartIndex = p_Startindex Then
                    Return m_arrVerkableungStreckeListeArr(index)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Every entry with a matching StartIndex is overwritten with the same passed reference,
        ''' which is not copied. Nothing happens when the array is Nothing or when no entry matches.
        ''' </summary>
        Public Sub setkabelstreckelistearrMitStartindex(ByVal p_Startindex As Integer, ByVal p_kabelstreckenliste As StreckeList)
            If m_arrVerkableungStreckeListeArr Is Nothing Then Exit Sub
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = m_arrVerkableungStreckeListeArr.GetLength(0) - 1
            For index As Integer = startIndex To endIndex
                If m_arrVerkableungStreckeListeArr(index).StartIndex = p_Startindex Then
                    m_arrVerkableungStreckeListeArr(index) = p_kabelstreckenliste
                End If
            Next
        End Sub

        Public Function addVerkableungStrecke(ByVal p_neueStreckeliste As StreckeList) As Boolean
            Return addStreckeliste(p_neueStreckeliste)
        End Function

        Public Sub Clear()
            ReDim Preserve m_arrVerkableungStreckeListeArr(0)
            ' Setting the field to Nothing makes getLength return -1 and lets the next
            ' addStreckeliste start a new one-element array.
            m_arrVerkableungStreckeListeArr = Nothing
        End Sub

        Public Function Copy() As StreckeListeArray
            Dim copyStreckeListe As New StreckeListeArray()

            Dim arrVerkabelungStrecke As StreckeList()
            If Not m_arrVerkableungStreckeListeArr Is Nothing Then
                arrVerkabelungStrecke = m_arrVerkableungStreckeListeArr
                Dim i As Integer = 0
                While i < arrVerkabelungStrecke.Length
                    Dim eineVerkabelungStrecke As StreckeList = arrVerkabelungStrecke(i)
                    ' Each entry goes through addStreckeliste, which copies it again and applies
                    ' the same match on StartIndex and EndIndex. Entries in the source that share
                    ' an index pair end up in a single slot of the copy.
                    copyStreckeListe.addStreckeliste(eineVerkabelungStrecke.Copy)
                    i += 1
                End While
            End If
            Return copyStreckeListe
        End Function

        ''' <param name="objA">Die erste zu vergleichende Streckenliste</param>
        ''' <param name="objB">Die zweite zu vergleichende Streckenliste</param>
        ''' <summary>Vergleich 2 Streckenlisten und gibt das Ergebnis zurück</summary>
        Public Overloads Shared Function Equals(ByVal objA As StreckeListeArray, ByVal objB As StreckeListeArray) As Boolean
            If (objA Is Nothing And Not objB Is Nothing) Then
                Return False
            End If

            If (Not objA Is Nothing And objB Is Nothing) Then
                Return False
            End If

            If (objA Is Nothing And objB Is Nothing) Then
                Return True
            End If

            ' Lengths are compared first, so two instances whose fields are both Nothing (-1 each)
            ' are equal and the loop does not run. Otherwise entries are compared position by
            ' position with StreckeList.Equals.
            If Not (objA.getLength = objB.getLength) Then Return False

            For i As Integer = 0 To objA.getLength - 1
                If Not StreckeList.Equals(objA.m_arrVerkableungStreckeListeArr(i), objB.m_arrVerkableungStreckeListeArr(i)) Then Return False
            Next

            Return True

        End Function

    End Class
End Namespace
