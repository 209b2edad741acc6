' Keeps an array of connection-terminal records (Data) and answers counting, minimum and maximum
' questions about their strings and modules, optionally filtered by MPPT number or by a roof id.
' The array lives in m_arrAnschlussklemmen and may hold Nothing slots. Most queries skip those
' slots, and skip terminals whose AnzahlModuleProString times AnzahlStrings is not positive. The
' total module count is cached in m_AnzahlModule; the constructors, the ArrAnschlussklemmen
' setter, resetAnschlussklemmen and setAnschlussklemme set it back to -1 so getAnzahlModule
' recomputes. Through IXmlSerializable the list is written as an Anschlussklemmen element with a
' Count attribute and one Anschlussklemme child per slot, and ReadXml sizes the array from that
' Count before filling it.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Strangverschaltung.Anschlussklemme
Imports Galnelio.Helper
Imports Galnelio.Interface

Namespace Anschlussklemme


    Public Class DataList
        Implements IXmlSerializable
        Implements IDataList


        ''' <summary>
        ''' Nothing means no terminals at all; queries then return 0, Nothing or True rather than
        ''' failing. A non-Nothing array can still contain Nothing slots, and array position is the
        ''' terminal index used by setAnschlussklemme, getAnschlussklemme and
        ''' getAnzahlStraengeProDach.
        ''' </summary>
        Private m_arrAnschlussklemmen As Data() = Nothing
        ''' <summary>
        ''' -1 marks the cache as not computed. getAnzahlModule only trusts values above 0, so a
        ''' computed total of 0 is recounted on every call.
        ''' </summary>
        Private m_AnzahlModule As Integer = -1

        ''' <summary>
        ''' IXmlSerializable allows Nothing here; the XML layout is fixed by ReadXml and WriteXml
        ''' alone.
        ''' </summary>
        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        ''' <summary>
        ''' Hands out the same array object as ArrAnschlussklemmen, converted by reference to the
        ''' interface element type rather than copied.
        ''' </summary>
        Public ReadOnly Property Anschlussklemmen() As IData() Implements IDataList.Anschlussklemmen
            Get
                Return CType(ArrAnschlussklemmen, IData())
            End Get
        End Property

        ''' <summary>
        ''' Expects the reader on this object's wrapper element and leaves it after the wrapper's
        ''' end tag. Only an Anschlussklemmen child is interpreted; any other child element is
        ''' consumed and ignored. Exceptions are printed to the console and not rethrown, so the
        ''' caller gets whatever state was built up to that point.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Try
                Dim element As String
                Dim name As String
                ' An empty wrapper element is consumed and leaves the current array untouched.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                Else
                    ' The wrapper's own name is remembered so the loop can recognise its matching
                    ' end tag among nested end tags.
                    element = reader.LocalName
                    reader.ReadStartElement(element)
                    Do While True
                        If (reader.LocalName = element) And (reader.NodeType = XmlNodeType.EndElement) Then
                            Exit Do
                        End If
                        ' The branches below consume a whole child element and leave the reader on
                        ' the next node, so the loop continues without calling Read, which would
                        ' skip a sibling.
                        If reader.NodeType = XmlNodeType.Element Then
                            name = reader.LocalName
                            Select Case name
                                Case "Anschlussklemmen"
                                    Call ReadAnschlussklemmen(reader)
                                Case Else
                                    reader.ReadElementString()
                            End Select
                            Continue Do
                        End If
                        ' Whitespace, comments and other non-element nodes are stepped over one at
                        ' a time. If the stream ends first, the method returns without reading an
                        ' end tag.
                        If Not reader.Read() Then
                            Exit Sub
                        End If
                    Loop
                    ' Consumes the wrapper's end tag, which is where the exit test above stopped
                    ' the loop.
                    reader.ReadEndElement()
                End If

            Catch ex As Exception
                Console.WriteLine(ex.Message & "" & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' With a Nothing array nothing is written. Reading such output back therefore leaves a new
        ''' instance's array at Nothing.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            If Not m_arrAnschlussklemmen Is Nothing Then
                writer.WriteStartElement("Anschlussklemmen")
                ' Count is the full slot count including Nothing slots. For example, an array of 3
                ' with one Nothing slot writes Count="3" and three children, which matches the 3
                ' slots ReadAnschlussklemmen allocates.
                writer.WriteAttributeString("Count", (UBound(m_arrAnschlussklemmen) + 1).ToString())
                Dim _objAnschlussklemme As Data
                For Each _objAnschlussklemme In m_arrAnschlussklemmen
                    writer.WriteStartElement("Anschlussklemme")
                    ' A Nothing slot still gets an Anschlussklemme element, with two attributes
                    ' set to 0, so the number of children always equals Count.
                    If Not _objAnschlussklemme Is Nothing Then
                        _objAnschlussklemme.WriteXml(writer)
                    Else
                        writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1288), XmlConvert.ToString(0))
                        writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1312), XmlConvert.ToString(0))
                    End If
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
            End If
        End Sub

        ''' <summary>
        ''' Leaves the array at Nothing and the cache at its initial -1.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Each non-Nothing entry is rebuilt as a new Data from its seven properties, so the stored
        ''' Data objects are not the caller's. Nothing entries stay Nothing, and a Nothing argument
        ''' leaves the array at Nothing.
        ''' </summary>
        Public Sub New(ByVal p_ArrAnschlussklemmen As Data())
            If Not p_ArrAnschlussklemmen Is Nothing Then
                ReDim m_arrAnschlussklemmen(p_ArrAnschlussklemmen.GetLength(0) - 1)
                Dim i As Integer
                For i = 0 To p_ArrAnschlussklemmen.GetLength(0) - 1
                    Try
                        If ((i >= 0) And (i <= (p_ArrAnschlussklemmen.GetLength(0) - 1))) Then
                            If Not p_ArrAnschlussklemmen(i) Is Nothing Then
                                ' If building one element throws, the error is printed, that slot
                                ' stays Nothing and the loop goes on with the next index.
                                m_arrAnschlussklemmen(i) = New Data(p_ArrAnschlussklemmen(i).AnzahlModuleProString, p_ArrAnschlussklemmen(i).AnzahlStrings, p_ArrAnschlussklemmen(i).MPPT, p_ArrAnschlussklemmen(i).InterneVerschaltungsIndex, p_ArrAnschlussklemmen(i).Neigung, p_ArrAnschlussklemmen(i).Ausrichtung, p_ArrAnschlussklemmen(i).PVModul)
                            End If
                        End If
                    Catch ex As Exception
                        Console.WriteLine(ex.StackTrace & "" & ex.Message)
                    End Try
                Next
            End If
            ' Resets the cache because the array was just replaced.
            m_AnzahlModule = -1
        End Sub

        ''' <summary>
        ''' Rebuilds every non-Nothing terminal from its seven properties and hands the result to
        ''' the array constructor, so the copy's array and Data objects are separate from this
        ''' list's. A Nothing array gives a copy whose array is also Nothing.
        ''' </summary>
        Public Function copy() As DataList
            Dim _arrASK As Data() = Nothing
            If Not m_arrAnschlussklemmen Is Nothing Then
                ReDim _arrASK(getAnschlussklemmen.GetLength(0) - 1)
                Dim i As Integer
                For i = 0 To getAnschlussklemmen.GetLength(0) - 1
                    Try
                        If ((i >= 0) And (i <= (getAnschlussklemmen.GetLength(0) - 1))) Then
                            If Not getAnschlussklemme(i) Is Nothing Then
                                _arrASK(i) = New Data(getAnschlussklemme(i).AnzahlModuleProString, getAnschlussklemme(i).AnzahlStrings, getAnschlussklemme(i).MPPT, getAnschlussklemme(i).InterneVerschaltungsIndex, getAnschlussklemme(i).Neigung, getAnschlussklemme(i).Ausrichtung, getAnschlussklemme(i).PVModul)
                            End If
                        End If

                    Catch ex As Exception
                        Console.WriteLine(ex.StackTrace & "" & ex.Message)
                    End Try
                Next
            End If
            Return New DataList(_arrASK)
        End Function

        ''' <summary>
        ''' Reads the Anschlussklemmen element and replaces m_arrAnschlussklemmen with a new array
        ''' on every path that returns normally.
        ''' </summary>
        Private Sub ReadAnschlussklemmen(ByRef reader As XmlReader)
            Dim _objAnschlussklemme As Data
            Dim i As Integer
            Dim element As String
            Dim ArrAskK As Data()
            Dim Count As Integer
            ' The 0 is the fallback passed to XMLStringToInt32. A Count of 0 makes the ReDim below
            ' create a zero-length array.
            Count = XML.XMLStringToInt32(reader.GetAttribute("Count"), 0)
            ' The array is sized from Count before any child is read. Children fill slots 0, 1, 2
            ' and so on in document order, and slots with no matching child stay Nothing.
            ReDim ArrAskK(Count - 1)
            ' An empty element yields Count slots, all Nothing.
            If reader.IsEmptyElement Then
                reader.ReadElementString()
                m_arrAnschlussklemmen = ArrAskK
                Exit Sub
            End If
            i = 0
            element = reader.LocalName
            reader.ReadStartElement(element)
            Do While True
                If reader.LocalName = element And reader.NodeType = XmlNodeType.EndElement Then Exit Do
                If reader.NodeType = XmlNodeType.Element Then
                    Select Case reader.LocalName
                        Case "Anschlussklemme"
                            ' Data.ReadXml must consume the entire Anschlussklemme element,
                            ' because Continue Do below expects the reader already on the next
                            ' node.
                            _objAnschlussklemme = New Data
                            _objAnschlussklemme.ReadXml(reader)
                            ArrAskK(i) = _objAnschlussklemme
                            i = i + 1
                        Case Else
                            reader.ReadElementString()
                    End Select
                    Continue Do
                End If
                ' If the stream ends early, the slots filled so far are still stored.
                If Not reader.Read() Then
                    m_arrAnschlussklemmen = ArrAskK
                    Exit Sub
                End If
            Loop
            ' Consumes the Anschlussklemmen end tag so that ReadXml continues with the wrapper's
            ' next child.
            reader.ReadEndElement()
            m_arrAnschlussklemmen = ArrAskK
        End Sub

        Public Property ArrAnschlussklemmen() As Data()
            Get
                Return m_arrAnschlussklemmen
            End Get
            Set(ByVal Value As Data())
                ' The array is stored as passed, without copying, and the cached m_AnzahlModule
                ' is reset.
                m_arrAnschlussklemmen = Value
                m_AnzahlModule = -1
            End Set
        End Property

        ''' <summary>
        ''' Returns False at the first wired terminal that differs from the first wired one. A list
        ''' with no wired terminal, or with only one, returns True. Whether a terminal counts as
        ''' wired is decided by Data.getAnzahlModule here, not by the product test that the counting
        ''' methods use.
        ''' </summary>
        Public Function alleKlemmenGleichVerschaltet() As Boolean
            Dim objK As Data
            Dim objErste As Data = Nothing
            If Not m_arrAnschlussklemmen Is Nothing Then
                For Each objK In m_arrAnschlussklemmen
                    If Not objK Is Nothing Then
                        If objK.getAnzahlModule > 0 Then
                            ' Every wired terminal is compared with the first wired terminal.
                            ' Nothing slots and terminals without modules
                            ' are skipped. A Nothing array counts as uniformly wired.
                            If objErste Is Nothing Then
                                objErste = objK
                            ElseIf Not Data.Equals(objErste, objK) Then
                                Return False
                            End If
                        End If
                    End If
                Next
            Else
                Return True
            End If
            Return True
        End Function

        ''' <summary>
        ''' Drops the whole array and does not allocate a new one; the next setAnschlussklemme call
        ''' allocates it again.
        ''' </summary>
        Public Sub resetAnschlussklemmen(ByVal p_AnzahlAnschlussklemmen As Integer)
            m_arrAnschlussklemmen = Nothing
            m_AnzahlModule = -1
        End Sub

        ''' <summary>
        ''' On the first call after the array is Nothing, allocates p_AnzahlAnschlussklemmen empty
        ''' Data slots. Later calls ignore that argument, so the size can't grow this way. For an
        ''' existing slot, -1 (or Nothing for p_PVModul) means leave the field unchanged. For
        ''' example, setAnschlussklemme(4, 2, 10, -1, 1) sets slot 2 to 10 modules per string on
        ''' MPPT 1 and keeps its string count, so a field that is already set can't be changed back
        ''' to -1 through this method. An index outside the array is ignored without error.
        ''' </summary>
        Public Sub setAnschlussklemme(ByVal p_AnzahlAnschlussklemmen As Integer, ByVal index As Integer, ByVal p_AnzModuleProString As Integer, ByVal p_AnzStrings As Integer, ByVal p_MPPT As Integer, Optional ByVal p_InternerVerschaltungsIndex As Integer = -1, Optional ByVal p_Neigung As Double = -1, Optional ByVal p_Ausrichtung As Double = -1, Optional ByVal p_PVModul As IPVModul = Nothing)
            If m_arrAnschlussklemmen Is Nothing Then
                ' A p_AnzahlAnschlussklemmen of 0 gives a zero-length array, so the index test
                ' below then rejects every index.
                ReDim m_arrAnschlussklemmen(p_AnzahlAnschlussklemmen - 1)
                Dim i As Integer
                For i = 0 To m_arrAnschlussklemmen.Length - 1
                    m_arrAnschlussklemmen(i) = New Data()
                Next
            End If
            If ((index >= 0) And (index <= (m_arrAnschlussklemmen.GetLength(0) - 1))) Then
                If Not m_arrAnschlussklemmen(index) Is Nothing Then
                    If Not p_AnzModuleProString = -1 Then
                        m_arrAnschlussklemmen(index).AnzahlModuleProString = p_AnzModuleProString
                    End If
                    If Not p_AnzStrings = -1 Then
                        m_arrAnschlussklemmen(index).AnzahlStrings = p_AnzStrings
                    End If
                    If Not p_MPPT = -1 Then
                        m_arrAnschlussklemmen(index).MPPT = p_MPPT
                    End If
                    If Not p_InternerVerschaltungsIndex = -1 Then
                        m_arrAnschlussklemmen(index).InterneVerschaltungsIndex = p_InternerVerschaltungsIndex
                    End If
                    If Not p_Neigung = -1 Then
                        m_arrAnschlussklemmen(index).Neigung = p_Neigung
                    End If
                    If Not p_Ausrichtung = -1 Then
                        m_arrAnschlussklemmen(index).Ausrichtung = p_Ausrichtung
                    End If
                    If Not p_PVModul Is Nothing Then
                        m_arrAnschlussklemmen(index).PVModul = p_PVModul
                    End If
                Else
                    ' A slot that is Nothing (possible after the array setter or the constructor)
                    ' is replaced by a new Data that receives every argument as given, including
                    ' any -1 values.
                    m_arrAnschlussklemmen(index) = New Data(p_AnzModuleProString, p_AnzStrings, p_MPPT, p_InternerVerschaltungsIndex, p_Neigung, p_Ausrichtung, p_PVModul)
                End If
            End If
            m_AnzahlModule = -1
        End Sub

        ''' <summary>
        ''' Counts the slots whose AnzahlModuleProString times AnzahlStrings is greater than 0, the
        ''' wiring test used throughout this class. For example, slots (10 modules, 2 strings), (0,
        ''' 3) and Nothing give 1.
        ''' </summary>
        Public Function getAnzahlbeschalteterAnschlussklemmen() As Integer
            Dim i As Integer
            i = 0
            If Not m_arrAnschlussklemmen Is Nothing Then
                Dim objK As Data
                For Each objK In m_arrAnschlussklemmen
                    If Not objK Is Nothing Then
                        If objK.AnzahlModuleProString * objK.AnzahlStrings > 0 Then
                            i = i + 1
                        End If
                    End If
                Next
            Else
                Return i
            End If
            Return i
        End Function

        ''' <summary>
        ''' Takes the largest per-MPPT count of wired terminals over MPPT numbers 0 through
        ''' p_AnzahMPPT. For example, 2 wired terminals on MPPT 0 and 3 on MPPT 1 give 3. A negative
        ''' argument skips the loop and returns Integer.MinValue.
        ''' </summary>
        Public Function getMaxAnzahlbeschalteterAnschlussklemmen(ByVal p_AnzahMPPT As Integer) As Integer
            Dim i As Integer
            Dim iMPPT As Integer
            i = Integer.MinValue
            For iMPPT = 0 To p_AnzahMPPT
                If i < getAnzahlbeschalteterAnschlussklemmen(iMPPT) Then
                    i = getAnzahlbeschalteterAnschlussklemmen(iMPPT)
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Same wiring test as the parameterless overload, but only counts terminals whose MPPT
        ''' equals p_MPPT.
        ''' </summary>
        Public Function getAnzahlbeschalteterAnschlussklemmen(ByVal p_MPPT As Integer) As Integer
            Dim i As Integer
            Dim objK As Data
            i = 0
            If Not m_arrAnschlussklemmen Is Nothing Then
                For Each objK In m_arrAnschlussklemmen
                    If Not objK Is Nothing Then
                        If objK.AnzahlModuleProString * objK.AnzahlStrings > 0 Then
                            If p_MPPT = objK.MPPT Then
                                i = i + 1
                            End If
                        End If
                    End If
                Next
            Else
                Return i
            End If
            Return i
        End Function

        ''' <summary>
        ''' Returns the live Data object, so changes to it bypass the m_AnzahlModule reset. A
        ''' Nothing array, an index outside 0 to length-1 and a Nothing slot all return Nothing.
        ''' </summary>
        Public Function getAnschlussklemme(ByVal index As Integer) As Data
            If Not m_arrAnschlussklemmen Is Nothing Then
                If ((index >= 0) And (index <= m_arrAnschlussklemmen.GetLength(0) - 1)) Then
                    Return m_arrAnschlussklemmen(index)
                End If
            Else
                Return Nothing
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the stored array itself, not a copy.
        ''' </summary>
        Public Function getAnschlussklemmen() As Data()
            If Not m_arrAnschlussklemmen Is Nothing Then
                Return m_arrAnschlussklemmen
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' A cached value above 0 is returned unless p_neuBerechen is True, so counts changed
        ''' directly on Data objects show up only after a forced recount. The recount adds
        ''' AnzahlStrings times AnzahlModuleProString for every non-Nothing slot without the
        ''' positivity test. For example, (2 strings × 10) plus (3 × 8) gives 44, which is then
        ''' cached. A Nothing array returns 0 and leaves the cache as it is.
        ''' </summary>
        Public Function getAnzahlModule(Optional ByVal p_neuBerechen As Boolean = False) As Integer
            Dim i As Integer
            If m_AnzahlModule > 0 Then
                If Not p_neuBerechen Then
                    Return m_AnzahlModule
                End If
            End If
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = 0
            Else
                Return 0
            End If
            Dim j As Integer
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    i = i + m_arrAnschlussklemmen(j).AnzahlStrings * m_arrAnschlussklemmen(j).AnzahlModuleProString
                End If
            Next
            m_AnzahlModule = i
            Return i
        End Function

        ''' <summary>
        ''' Selects terminals by their own InterneVerschaltungsIndex and sums strings times modules,
        ''' with no positivity test.
        ''' </summary>
        Public Function getAnzahlModuleProDach(ByVal p_DachID As Integer) As Integer
            Dim i As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = 0
            Else
                Return 0
            End If
            Dim j As Integer
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).InterneVerschaltungsIndex = p_DachID Then
                        i = i + m_arrAnschlussklemmen(j).AnzahlStrings * m_arrAnschlussklemmen(j).AnzahlModuleProString
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Here the roof of each terminal comes from p_verschaltung.getDachVonASKIndex with the
        ''' slot index, not from InterneVerschaltungsIndex as in getAnzahlModuleProDach, so the two
        ''' methods can assign a terminal to different roofs. Only wired terminals add their
        ''' AnzahlStrings.
        ''' </summary>
        Public Function getAnzahlStraengeProDach(ByVal p_DachID As Integer, ByVal p_verschaltung As Verschaltung) As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = 0
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If p_verschaltung.getDachVonASKIndex(j) = p_DachID Then
                            i = i + m_arrAnschlussklemmen(j).AnzahlStrings
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Sums AnzahlStrings over wired terminals. For example, (10 × 2), (8 × 3) and (0 × 4) give
        ''' 5, because the last terminal fails the product test.
        ''' </summary>
        Public Function getAnzahlStraenge() As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = 0
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        i = i + m_arrAnschlussklemmen(j).AnzahlStrings
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Spread between the largest and smallest AnzahlModuleProString among wired terminals. For
        ''' example, terminals with 10 and 8 modules per string give 2. A single wired terminal
        ''' gives 0, and no wired terminal hits the sentinel checks and also returns 0.
        ''' </summary>
        Public Function getDifferenzAnzahlModuleProStrang() As Integer
            Dim i As Integer
            Dim min As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                min = Integer.MaxValue
            Else
                Return 0
            End If
            i = Integer.MinValue
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If m_arrAnschlussklemmen(j).AnzahlModuleProString < min Then
                            min = m_arrAnschlussklemmen(j).AnzahlModuleProString
                        End If
                        If m_arrAnschlussklemmen(j).AnzahlModuleProString > i Then
                            i = m_arrAnschlussklemmen(j).AnzahlModuleProString
                        End If
                    End If
                End If
            Next
            If min = Integer.MaxValue Then
                Return 0
            End If
            If i = Integer.MinValue Then
                Return 0
            End If
            Return i - min
        End Function

        ''' <summary>
        ''' With no wired terminal the result is Integer.MinValue, while a Nothing array returns 0,
        ''' so callers must handle both values.
        ''' </summary>
        Public Function getMaxAnzahlModuleProString() As Integer
            Dim i As Integer
            Dim j As Integer
            If m_arrAnschlussklemmen Is Nothing Then
                Return 0
            End If
            i = Integer.MinValue
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If i < m_arrAnschlussklemmen(j).AnzahlModuleProString Then
                            i = m_arrAnschlussklemmen(j).AnzahlModuleProString
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Returns the AnzahlModuleProString of the first wired terminal on p_Mppt in array order,
        ''' because the loop exits on the first value that beats the start value. Integer.MinValue
        ''' means no wired terminal on that MPPT, and 0 means the array is Nothing.
        ''' </summary>
        Public Function getAnzahlModuleProString(ByVal p_Mppt As Integer) As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MinValue
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If p_Mppt = m_arrAnschlussklemmen(j).MPPT Then
                        If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                            If i < m_arrAnschlussklemmen(j).AnzahlModuleProString Then
                                i = m_arrAnschlussklemmen(j).AnzahlModuleProString
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Sums AnzahlStrings of the wired terminals on p_Mppt. For example, terminals with 2 and 3
        ''' strings on MPPT 1 give 5. With no match the result stays Integer.MinValue, not 0, and a
        ''' Nothing array returns 0.
        ''' </summary>
        Public Function getAnzahlStraenge(ByVal p_Mppt As Integer) As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MinValue
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If p_Mppt = m_arrAnschlussklemmen(j).MPPT Then
                        If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                            ' The sentinel is turned into 0 on the first match so the sum starts
                            ' from zero.
                            If i = Integer.MinValue Then
                                i = 0
                            End If
                            i = i + m_arrAnschlussklemmen(j).AnzahlStrings
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Returns the MPPT number with the most strings among 0 to p_AnzahlMPPT-1. The strict
        ''' comparison gives ties to the lower number, and an MPPT without wired terminals reports
        ''' Integer.MinValue, so it loses to any MPPT that has strings. For example, counts
        ''' MinValue, 4, 4 give 1. A p_AnzahlMPPT of 0 or less, or a Nothing array, returns 0.
        ''' </summary>
        Public Function getMPPTIndexMitMaxStraenge(ByVal p_AnzahlMPPT As Integer) As Integer
            Dim i As Integer
            Dim maxMPPT As Integer
            Dim iMPPT As Integer
            i = Integer.MinValue
            maxMPPT = 0
            If m_arrAnschlussklemmen Is Nothing Then
                Return 0
            End If
            For iMPPT = 0 To p_AnzahlMPPT - 1
                If i < getAnzahlStraenge(iMPPT) Then
                    i = getAnzahlStraenge(iMPPT)
                    maxMPPT = iMPPT
                End If
            Next
            Return maxMPPT
        End Function

        ''' <summary>
        ''' With no wired terminal the result is Integer.MaxValue.
        ''' </summary>
        Public Function getMinAnzahlModuleProString() As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MaxValue
            Else
                Return 0
            End If

            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If i > m_arrAnschlussklemmen(j).AnzahlModuleProString Then
                            i = m_arrAnschlussklemmen(j).AnzahlModuleProString
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' With no wired terminal the result is Integer.MinValue.
        ''' </summary>
        Public Function getMaxAnzahlStraenge() As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MinValue
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If i < m_arrAnschlussklemmen(j).AnzahlStrings Then
                            i = m_arrAnschlussklemmen(j).AnzahlStrings
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Same scan as getMPPTIndexMitMaxStraenge but returns the string count instead of the MPPT
        ''' number. If no MPPT has wired terminals, or p_AnzahlMPPT is 0 or less, the result is
        ''' Integer.MinValue.
        ''' </summary>
        Public Function getMaxAnzahlStraengeAmMPPT(ByVal p_AnzahlMPPT As Integer) As Integer
            Dim i As Integer
            Dim MPPT As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MinValue
            Else
                Return 0
            End If
            For MPPT = 0 To p_AnzahlMPPT - 1
                If i < getAnzahlStraenge(MPPT) Then
                    i = getAnzahlStraenge(MPPT)
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' With no wired terminal the result is Integer.MaxValue.
        ''' </summary>
        Public Function getMinAnzahlStraenge() As Integer
            Dim i As Integer
            Dim j As Integer
            If Not m_arrAnschlussklemmen Is Nothing Then
                i = Integer.MaxValue
            Else
                Return 0
            End If
            For j = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If Not m_arrAnschlussklemmen(j) Is Nothing Then
                    If m_arrAnschlussklemmen(j).AnzahlModuleProString * m_arrAnschlussklemmen(j).AnzahlStrings > 0 Then
                        If i > m_arrAnschlussklemmen(j).AnzahlStrings Then
                            i = m_arrAnschlussklemmen(j).AnzahlStrings
                        End If
                    End If
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' A negative p_Strang, or one past the last string, falls through every check and returns
        ''' 0.
        ''' </summary>
        Public Function getAnzahlModuleVonStraenge(ByVal p_Strang As Integer) As Integer
            Dim i As Integer
            Dim moduleIndex As Integer
            Dim moduleStrang As Integer
            If m_arrAnschlussklemmen Is Nothing Then
                Return 0
            End If
            moduleStrang = 0
            For i = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                ' Strings are numbered consecutively across terminals in array order. Example:
                ' terminal 0 with 2 strings of 10 and terminal 1 with 3 strings of 8 give strings
                ' 0 and 1 with 10 modules, strings 2 to 4 with 8, and 0 for string 5. Nothing
                ' slots are skipped, and terminals with strings but no modules still use up
                ' numbers.
                If Not m_arrAnschlussklemmen(i) Is Nothing Then
                    For moduleIndex = 0 To m_arrAnschlussklemmen(i).AnzahlStrings - 1
                        If moduleStrang = p_Strang Then
                            Return m_arrAnschlussklemmen(i).AnzahlModuleProString
                        End If
                        moduleStrang = moduleStrang + 1
                    Next
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Unlike the other methods, this test accepts any non-zero product, so a negative product
        ''' also counts as set. An index above the last slot returns False.
        ''' </summary>
        Public Function istAnschlussklemmengesetzt(ByVal p_Anschlussklemme As Integer) As Boolean
            If getAnschlussklemmen() Is Nothing Then
                Return False
            ElseIf p_Anschlussklemme <= (getAnschlussklemmen().GetLength(0) - 1) Then
                If Not getAnschlussklemmen()(p_Anschlussklemme) Is Nothing Then
                    If getAnschlussklemmen()(p_Anschlussklemme).AnzahlModuleProString * getAnschlussklemmen()(p_Anschlussklemme).AnzahlStrings <> 0 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Declared with Shadows, so a call made through an Object reference runs Object.ToString
        ''' instead. The leading count may come from the m_AnzahlModule cache.
        ''' </summary>
        Public Shadows Function ToString() As String
            Dim _objAnschlussKlemmeString As String
            Dim _objAnschlussklemme As Data
            _objAnschlussKlemmeString = String.Empty
            _objAnschlussKlemmeString = _objAnschlussKlemmeString & getAnzahlModule(False).ToString("") & ""
            If Not ArrAnschlussklemmen Is Nothing Then
                For Each _objAnschlussklemme In ArrAnschlussklemmen
                    If Not _objAnschlussklemme Is Nothing Then
                        _objAnschlussKlemmeString = _objAnschlussKlemmeString & _objAnschlussklemme.AnzahlStrings.ToString() & "" & _objAnschlussklemme.AnzahlModuleProString.ToString() & ""
                    Else
                        _objAnschlussKlemmeString = _objAnschlussKlemmeString & ""
                    End If
                Next
            End If
            Return _objAnschlussKlemmeString
        End Function

        ''' <summary>
        ''' Adds one entry per slot, with 0 for Nothing slots, so list positions match terminal
        ''' indices. AnzahlStrings is reported even for terminals that fail the wiring test. A
        ''' Nothing array returns Nothing, not an empty list.
        ''' </summary>
        Public Function getListStrangVerteilung() As List(Of Integer)
            If m_arrAnschlussklemmen Is Nothing Then
                Return Nothing
            End If

            Dim _list As New List(Of Integer)
            Dim i As Integer
            For i = 0 To m_arrAnschlussklemmen.GetLength(0) - 1
                If m_arrAnschlussklemmen(i) Is Nothing Then
                    _list.Add(0)
                Else
                    _list.Add(m_arrAnschlussklemmen(i).AnzahlStrings)
                End If
            Next
            Return _list
        End Function

        ''' <summary>
        ''' Delegates to the Shared overload, passing Me as the first argument.
        ''' </summary>
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            Return Equals(Me, o)
        End Function

        ''' <summary>
        ''' vergleicht 2 AnschlussklemmenObjekte auf gleichheit
        ''' </summary>
        Public Shared Overloads Function Equals(ByVal x1 As Object, ByVal x2 As Object) As Boolean
            ' Checks run in this order: same reference, Nothing on either side, then the exact
            ' runtime type, so an instance of a derived class never equals a base DataList.
            If x1 Is x2 Then
                Return True
            ElseIf x1 Is Nothing Then
                Return False
            ElseIf x2 Is Nothing Then
                Return False
            ElseIf x1.GetType().Equals(x2.GetType()) Then
            Else
                Return False
            End If

            Dim objListA As DataList
            Dim objListB As DataList
            Dim objAskListA As List(Of Data)
            Dim objAskListB As List(Of Data)
            Dim i As Integer

            If TypeOf x1 Is DataList Then
                objListA = CType(x1, DataList)
                objListB = CType(x2, DataList)
                ' If either array is Nothing, the lists are equal only when both arrays are
                ' Nothing.
                If objListA.m_arrAnschlussklemmen Is Nothing OrElse objListB.m_arrAnschlussklemmen Is Nothing Then
                    Return objListA.m_arrAnschlussklemmen Is objListB.m_arrAnschlussklemmen
                End If
                ' The length includes Nothing slots, so lists that differ only in the number of
                ' empty slots are unequal.
                If objListA.m_arrAnschlussklemmen.Length <> objListB.m_arrAnschlussklemmen.Length Then
                    Return False
                End If

                ' Both lists are sorted by the same six fields before a pairwise comparison, so
                ' equality does not depend on terminal order. PVModul is not part of the sort key.
                ' Both arrays must be free of Nothing slots, because the key
                ' selectors read every element.
                objAskListA = objListA.m_arrAnschlussklemmen.OrderBy(Function(k As Data) k.AnzahlModuleProString).ThenBy(Function(k As Data) k.AnzahlStrings).ThenBy(Function(k As Data) k.Ausrichtung).ThenBy(Function(k As Data) k.InterneVerschaltungsIndex).ThenBy(Function(k As Data) k.MPPT).ThenBy(Function(k As Data) k.Neigung).ToList()
                objAskListB = objListB.m_arrAnschlussklemmen.OrderBy(Function(k As Data) k.AnzahlModuleProString).ThenBy(Function(k As Data) k.AnzahlStrings).ThenBy(Function(k As Data) k.Ausrichtung).ThenBy(Function(k As Data) k.InterneVerschaltungsIndex).ThenBy(Function(k As Data) k.MPPT).ThenBy(Function(k As Data) k.Neigung).ToList()

                For i = 0 To objAskListA.Count - 1
                    ' After sorting, elements are compared pair by pair with Data's Equals. For
                    ' example, [(10 modules, 2 strings), (8, 3)] and [(8, 3), (10, 2)] both sort
                    ' to [(8, 3), (10, 2)] and match.
                    If Not objAskListA(i).Equals(objAskListB(i)) Then
                        Return False
                    End If
                Next
                Return True
            End If

            Return True
        End Function

        ''' <summary>
        ''' Überprüft die aufgerufene Instanze auf gleichheit mit dem übergeben Objekt
        ''' </summary>
        Public Shared Operator =(ByVal objA As DataList, ByVal objB As DataList) As Boolean
            ' Both operators go through the Shared Equals, so Nothing operands are handled: two
            ' Nothing lists compare equal, and one Nothing list compares unequal to any other
            ' list.
            Return Equals(objA, objB)
        End Operator

        Public Shared Operator <>(ByVal objA As DataList, ByVal objB As DataList) As Boolean
            Return Not Equals(objA, objB)
        End Operator

    End Class

End Namespace
