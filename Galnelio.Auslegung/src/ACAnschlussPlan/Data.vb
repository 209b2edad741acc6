' Holds an AC connection plan made of a list of inverter items, a list of sub-distribution items
' and a main line, and reads and writes them as XML through IXmlSerializable. Items enter through
' the add methods, which give each one the lowest free ID. erstelleAnschlussplan then sets each
' inverter's AnPhase1..3 flags to keep the phase loads even. Every power figure is recomputed on
' demand from those flags, with a rating split evenly over the inverter's feed phases, and
' currents are that power divided by 230. Fuse ratings come from walking
' Konstanten.c_Sicherungsstufen, and cable cross-sections from walking c_KabelQuerschnittStufen.
' An Unterverteilung value of -1 marks an inverter assigned to no sub-distribution.
#Region "Imports"

Imports System.Xml
Imports System.Xml.Serialization
Imports Galnelio.Helper
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Typ

#End Region

Namespace ACAnschlussPlan
''' <summary>
''' Implements IXmlSerializable so that an XmlSerializer handling a containing object calls ReadXml
''' and WriteXml here instead of mapping the fields itself.
''' </summary>
Public Class Data
    Implements IXmlSerializable

#Region "Attributes"

    ''' <summary>
    ''' Written and read as the element maxAnzahlUnterverteilungen. A value of 0 selects the
    ''' branches without sub-distributions in getHauptACSicherungVorZaeler.
    ''' </summary>
    Private m_maxAnzahlUnterverteilungen As Integer
    ''' <summary>
    ''' Serialized under the element name GesamtSpannungsabfall_prozent. Besides the properties,
    ''' XML, Equals and Copy, no code here reads it.
    ''' </summary>
    Private m_GesamtSpannungsabfall As Double
    ''' <summary>
    ''' Nothing until it is set or loaded. getMinimalerQueschnittAC_AbHV_qmm dereferences it and its
    ''' KabelMaterial, so both must be set before that call.
    ''' </summary>
    Private m_Hauptleitung As ItemHauptleitung
    ''' <summary>
    ''' Public, and Nothing until the first add or load. The methods below that read it return 0 or
    ''' Nothing when it is Nothing instead of failing. Each item's AnPhase1..3 flags and its
    ''' Unterverteilung value are the inputs to the power and fuse calculations.
    ''' </summary>
    Public m_arrACAnschlussplanWechselrichterItem As List(Of ItemWechselrichter)
    ''' <summary>
    ''' Public, and Nothing until the first add or load. Items are looked up by ID through the
    ''' lookup and cable getters, which feed the per-sub-distribution cross-section search.
    ''' </summary>
    Public m_arrACAnschlussplanUnterverteilungItem As List(Of ItemUnterverteilung)

#End Region

#Region "Serialization"

    ''' <summary>
    ''' No schema is supplied, which is the usual return for IXmlSerializable implementations.
    ''' </summary>
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Consumes the whole wrapper element the reader is on, including its end tag, and dispatches
    ''' each child by local name, so child order does not matter. Read items are appended through
    ''' the add methods, which overwrite each item's ID with the lowest free one. For example,
    ''' loading three inverters into an empty plan gives them IDs 0, 1 and 2 in document order.
    ''' Existing list contents are not cleared first.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Dim containerItem1 As String
        Dim containerItem2 As String
        Dim container As String

        ' A self-closing wrapper has no children and no end tag, so it is consumed in one call and
        ' nothing changes.
        If reader.IsEmptyElement Then
            reader.ReadElementString()
            Exit Sub
        End If

        ' The wrapper's own name is remembered so the loop stops only at its matching end tag,
        ' whatever the caller named the element.
        container = reader.LocalName
        reader.ReadStartElement(container)

        ' Element nodes are dispatched. Any other node, such as whitespace or a comment, is
        ' stepped over with Read, and the Sub returns early if the stream ends before the end tag.
        Do While Not (reader.LocalName = container And reader.NodeType = XmlNodeType.EndElement)
            If reader.NodeType = XmlNodeType.Element Then
                Select Case reader.LocalName
                    Case "maxAnzahlUnterverteilungen"
                        ' XmlConvert is used in both directions so that numbers round-trip
                        ' independently of culture.
                        Me.m_maxAnzahlUnterverteilungen = XmlConvert.ToInt32(reader.ReadElementString)
                    Case "GesamtSpannungsabfall_prozent"
                        Me.m_GesamtSpannungsabfall = XmlConvert.ToDouble(reader.ReadElementString)
                    Case "Hauptleitung"
                        ' A fresh main line replaces any existing one. Its ReadXml is handed the
                        ' reader on the Hauptleitung start tag, which matches WriteXml, where this
                        ' method writes that wrapper itself.
                        Me.m_Hauptleitung = New ItemHauptleitung
                        m_Hauptleitung.ReadXml(reader)
                    ' Two element names are accepted for each list. The second form matches the
                    ' default root name that XmlSerializer gives a List(Of ItemWechselrichter),
                    ' which is what WriteXml produces.
                    Case "ArrayOfACAnschlussplanWechselrichterItem"
                        containerItem1 = reader.LocalName
                        reader.ReadStartElement(containerItem1)
                        ' The inner loop runs to the list's own end tag. Children other than the
                        ' expected item element are skipped whole.
                        Do While Not (reader.LocalName = containerItem1 And reader.NodeType = XmlNodeType.EndElement)
                            If reader.NodeType = XmlNodeType.Element Then
                                containerItem2 = reader.LocalName
                                Select Case containerItem2
                                    Case "ACAnschlussplanWechselrichterItem"
                                        Dim newACAnschlussplanWechselrichterItem As New ItemWechselrichter
                                        newACAnschlussplanWechselrichterItem.ReadXml(reader)
                                        ' Goes through the add method so the item gets a fresh ID
                                        ' and the list is created if it is still Nothing.
                                        Me.addACAnschlussPlanWechselrichterItem(newACAnschlussplanWechselrichterItem)
                                    Case Else
                                        reader.ReadElementString()
                                End Select
                            ElseIf Not reader.Read() Then
                                Exit Sub
                            End If
                        Loop
                        reader.ReadEndElement()
                    ' Same loop as above, for the list element name that WriteXml emits.
                    Case "ArrayOfItemWechselrichter"
                        containerItem1 = reader.LocalName
                        reader.ReadStartElement(containerItem1)
                        Do While Not (reader.LocalName = containerItem1 And reader.NodeType = XmlNodeType.EndElement)
                            If reader.NodeType = XmlNodeType.Element Then
                                containerItem2 = reader.LocalName
                                Select Case containerItem2
                                    Case "ItemWechselrichter"
                                        Dim newACAnschlussplanWechselrichterItem As New ItemWechselrichter
                                        newACAnschlussplanWechselrichterItem.ReadXml(reader)
                                        Me.addACAnschlussPlanWechselrichterItem(newACAnschlussplanWechselrichterItem)
                                    Case Else
                                        reader.ReadElementString()
                                End Select
                            ElseIf Not reader.Read() Then
                                Exit Sub
                            End If
                        Loop
                        reader.ReadEndElement()
                    ' Sub-distribution lists are read the same way as inverter lists, again with a
                    ' fresh ID per item.
                    Case "ArrayOfACAnschlussplanUnterverteilungItem"
                        containerItem1 = reader.LocalName
                        reader.ReadStartElement(containerItem1)
                        Do While Not (reader.LocalName = containerItem1 And reader.NodeType = XmlNodeType.EndElement)
                            If reader.NodeType = XmlNodeType.Element Then
                                containerItem2 = reader.LocalName
                                Select Case containerItem2
                                    Case "ACAnschlussplanUnterverteilungItem"
                                        Dim newACAnschlussplanUnterverteilungItem As New ItemUnterverteilung
                                        newACAnschlussplanUnterverteilungItem.ReadXml(reader)
                                        Me.addACAnschlussPlanUnterverteilungItem(newACAnschlussplanUnterverteilungItem)
                                    Case Else
                                        reader.ReadElementString()
                                End Select
                            ElseIf Not reader.Read() Then
                                Exit Sub
                            End If
                        Loop
                        reader.ReadEndElement()
                    Case "ArrayOfItemUnterverteilung"
                        containerItem1 = reader.LocalName
                        reader.ReadStartElement(containerItem1)
                        Do While Not (reader.LocalName = containerItem1 And reader.NodeType = XmlNodeType.EndElement)
                            If reader.NodeType = XmlNodeType.Element Then
                                containerItem2 = reader.LocalName
                                Select Case containerItem2
                                    Case "ItemUnterverteilung"
                                        Dim newACAnschlussplanUnterverteilungItem As New ItemUnterverteilung
                                        newACAnschlussplanUnterverteilungItem.ReadXml(reader)
                                        Me.addACAnschlussPlanUnterverteilungItem(newACAnschlussplanUnterverteilungItem)
                                    Case Else
                                        reader.ReadElementString()
                                End Select
                            ElseIf Not reader.Read() Then
                                Exit Sub
                            End If
                        Loop
                        reader.ReadEndElement()
                    ' Unknown elements are skipped, so input with extra fields still loads.
                    Case Else
                        reader.ReadElementString()
                End Select
            ElseIf Not reader.Read() Then
                Exit Sub
            End If
        Loop
        ' Consumes the wrapper's end tag, leaving the reader after this object as XmlSerializer
        ' expects.
        reader.ReadEndElement()
    End Sub


    ''' <summary>
    ''' Writes only the child content, because the caller's serializer has already opened the
    ''' wrapper element. Lists and the main line are left out when they are Nothing. ReadXml accepts
    ''' this because it dispatches by name and leaves missing parts at their current values.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml

        Dim acAnschlussplanWechselrichterSerializer As XmlSerializer
        Dim acAnschlussplanunterverteilungSerializer As XmlSerializer
        writer.WriteElementString("maxAnzahlUnterverteilungen", XmlConvert.ToString(Me.m_maxAnzahlUnterverteilungen))
        If Me.m_arrACAnschlussplanWechselrichterItem IsNot Nothing Then
            ' The list is written as one element containing one child per item, under the
            ' serializer's root name for the list's runtime type.
            acAnschlussplanWechselrichterSerializer = New XmlSerializer(Me.m_arrACAnschlussplanWechselrichterItem.GetType)
            acAnschlussplanWechselrichterSerializer.Serialize(writer, Me.m_arrACAnschlussplanWechselrichterItem)
        End If
        If Me.m_arrACAnschlussplanUnterverteilungItem IsNot Nothing Then
            acAnschlussplanunterverteilungSerializer = New XmlSerializer(Me.m_arrACAnschlussplanUnterverteilungItem.GetType)
            acAnschlussplanunterverteilungSerializer.Serialize(writer, Me.m_arrACAnschlussplanUnterverteilungItem)
        End If
        If Me.m_Hauptleitung IsNot Nothing Then
            writer.WriteStartElement("Hauptleitung")
            m_Hauptleitung.WriteXml(writer)
            writer.WriteEndElement()
        End If
        writer.WriteElementString("GesamtSpannungsabfall_prozent", XmlConvert.ToString(Me.m_GesamtSpannungsabfall))
    End Sub

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Both lists and the main line start as Nothing, and the numeric fields start at 0.
    ''' </summary>
    Public Sub New()
        Me.m_arrACAnschlussplanWechselrichterItem = Nothing
        Me.m_arrACAnschlussplanUnterverteilungItem = Nothing
        Me.m_Hauptleitung = Nothing
    End Sub

#End Region

#Region "Properties"

    Public Property maxAnzahlUnterverteilungen() As Integer
        Get
            Return m_maxAnzahlUnterverteilungen
        End Get
        Set(ByVal value As Integer)
            m_maxAnzahlUnterverteilungen = value
        End Set
    End Property

    Public Property GesamtSpannungsabfall() As Double
        Get
            Return m_GesamtSpannungsabfall
        End Get
        Set(ByVal value As Double)
            m_GesamtSpannungsabfall = value
        End Set
    End Property

    Public Property Hauptleitung() As ItemHauptleitung
        Get
            Return m_Hauptleitung
        End Get
        Set(ByVal value As ItemHauptleitung)
            m_Hauptleitung = value
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Takes a Data argument, so calls with a Data reference pick this overload over Object.Equals.
    ''' It defers to the Shared overload, which also handles Nothing.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As Data) As Boolean
        Return Data.Equals(Me, obj)
    End Function


    ''' <summary>
    ''' Compares by value. Two Nothing references are equal and one Nothing is not. Otherwise both
    ''' numbers, both lists (through Compare.Equals) and the main lines (through
    ''' ItemHauptleitung.Equals) must match. GesamtSpannungsabfall is compared with exact Double
    ''' equality.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal objA As Data, ByVal objB As Data) As Boolean

        If objA Is Nothing AndAlso objB Is Nothing Then Return True

        If objA IsNot Nothing AndAlso objB Is Nothing Then Return False

        If objA Is Nothing AndAlso objB IsNot Nothing Then Return False

        If Not objA.m_maxAnzahlUnterverteilungen = objB.m_maxAnzahlUnterverteilungen Then Return False

        If Not objA.m_GesamtSpannungsabfall = objB.m_GesamtSpannungsabfall Then Return False

        If Not Compare.Equals(Of ItemWechselrichter)(objA.m_arrACAnschlussplanWechselrichterItem, objB.m_arrACAnschlussplanWechselrichterItem) Then Return False

        If Not Compare.Equals(Of ItemUnterverteilung)(objA.m_arrACAnschlussplanUnterverteilungItem, objB.m_arrACAnschlussplanUnterverteilungItem) Then Return False

        If Not ItemHauptleitung.Equals(objA.m_Hauptleitung, objB.m_Hauptleitung) Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Builds a deep copy item by item through each item's Copy. Nothing entries in either list are
    ''' dropped, and a list that is Nothing stays Nothing in the copy. Items are added to the lists
    ''' directly, bypassing the add methods, so their IDs are not reassigned here.
    ''' </summary>
    Public Function Copy() As Data

        Dim res As New Data
        res.maxAnzahlUnterverteilungen = Me.maxAnzahlUnterverteilungen
        If Me.m_arrACAnschlussplanWechselrichterItem IsNot Nothing Then
            res.m_arrACAnschlussplanWechselrichterItem = New List(Of ItemWechselrichter)

            For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                If el IsNot Nothing Then
                    res.m_arrACAnschlussplanWechselrichterItem.Add(el.Copy)
                End If
            Next
        End If

        If Me.m_arrACAnschlussplanUnterverteilungItem IsNot Nothing Then
            res.m_arrACAnschlussplanUnterverteilungItem = New List(Of ItemUnterverteilung)
            For Each el As ItemUnterverteilung In Me.m_arrACAnschlussplanUnterverteilungItem
                If el IsNot Nothing Then
                    res.m_arrACAnschlussplanUnterverteilungItem.Add(el.Copy)
                End If
            Next
        End If
        If Me.m_Hauptleitung IsNot Nothing Then
            res.Hauptleitung = Me.m_Hauptleitung.Copy
        End If
        res.GesamtSpannungsabfall = Me.GesamtSpannungsabfall

        Return res
    End Function

    ''' <summary>
    ''' Takes the largest of the three phase powers inside one sub-distribution and divides it by
    ''' 230, the phase voltage used throughout. For example, phase loads of 4600, 2300 and 0 W give
    ''' 4600 / 230 = 20 A. A p_UV_Key of -1 covers the inverters assigned to no sub-distribution.
    ''' </summary>
    Public Function getMaximalenACStromProUV(ByVal p_UV_Key As Integer) As Double

        Return Math.Max(Math.Max(Me.getLeistungPhaseEinsPro_UV(p_UV_Key), Me.getLeistungPhaseZweiPro_UV(p_UV_Key)), Me.getLeistungPhaseDreiPro_UV(p_UV_Key)) / 230.0
    End Function
    ''' <summary>
    ''' Same rule for the whole plant: the power of the most loaded phase divided by 230.
    ''' </summary>
    Public Function getMaximalenACStrom() As Double

        Return Me.getMaximalenACLeistung() / 230.0
    End Function

    Public Function getMaximalenACLeistungProUV(ByVal p_UV_Key As Integer) As Double

        Return Math.Max(Math.Max(Me.getLeistungPhaseEinsPro_UV(p_UV_Key), Me.getLeistungPhaseZweiPro_UV(p_UV_Key)), Me.getLeistungPhaseDreiPro_UV(p_UV_Key))
    End Function


    ''' <summary>
    ''' Uses the most loaded phase over all inverters rather than the sum, because each phase
    ''' carries only its own share.
    ''' </summary>
    Public Function getMaximalenACLeistung() As Double
        Return Math.Max(Math.Max(Me.getLeistungVonPhaseEins_W, Me.getLeistungVonPhaseZwei_W), Me.getLeistungVonPhaseDrei_W())
    End Function


    ''' <summary>
    ''' Chooses the fuse before the meter in three cases. With no sub-distributions and exactly one
    ''' inverter, it is the largest fuse among unassigned inverters, which is that inverter's own
    ''' fuse when its Unterverteilung is -1. With no sub-distributions and several inverters, it
    ''' must be selective to the largest sub-distribution main fuse and cover the summed per-phase
    ''' fuses of unassigned inverters. Otherwise the upstream value is 0 and the result covers the
    ''' per-phase fuse sum of every inverter.
    ''' </summary>
    Public Function getHauptACSicherungVorZaeler() As Double
        If Me.maxAnzahlUnterverteilungen = 0 And Me.getAnzahlBenutzterWechselrichter = 1 Then
            Return Me.getMaximaleWRsicherunginUV(-1)
        ElseIf Me.maxAnzahlUnterverteilungen = 0 Then
            Return Me.getSelectiveSicherung(Me.getMaxHauptSicherungInUVS, Me.getSummeMaximumPhaseWRsicherunginUV(-1))
        Else
            Return Me.getSelectiveSicherung(0.0, Me.getSummeMaximumPhaseWRsicherungAnHV)

        End If
    End Function
    ''' <summary>
    ''' Passes the value before the meter as both the upstream fuse and the node current, so
    ''' getSelectiveSicherung returns a step selective to it. With the example steps given there, 16
    ''' A before the meter gives 25 A after it.
    ''' </summary>
    Public Function getHauptACSicherungNachZaeler() As Double
        Return Me.getSelectiveSicherung(Me.getHauptACSicherungVorZaeler, Me.getHauptACSicherungVorZaeler)
    End Function
    ''' <summary>
    ''' Nothing is ignored. The ID is set before the item joins the list, so the search for the
    ''' lowest free ID does not see the item itself.
    ''' </summary>
    Public Sub addACAnschlussPlanWechselrichterItem(ByVal p_newACAnschlussPlanWechselrichterItem As ItemWechselrichter)
        If p_newACAnschlussPlanWechselrichterItem Is Nothing Then Exit Sub
        p_newACAnschlussPlanWechselrichterItem.ID = Me.getNextWechselrichterID()
        If Me.m_arrACAnschlussplanWechselrichterItem IsNot Nothing Then
            Me.m_arrACAnschlussplanWechselrichterItem.Add(p_newACAnschlussPlanWechselrichterItem)
        Else
            Me.m_arrACAnschlussplanWechselrichterItem = New List(Of ItemWechselrichter)

            Me.m_arrACAnschlussplanWechselrichterItem.Add(p_newACAnschlussPlanWechselrichterItem)
        End If
    End Sub
    ''' <summary>
    ''' Same rules as the inverter add: Nothing is ignored, the lowest free ID is assigned before
    ''' the append, and the list is created on first use.
    ''' </summary>
    Public Sub addACAnschlussPlanUnterverteilungItem(ByVal p_newACAnschlussPlanUnterverteilungItem As ItemUnterverteilung)
        If p_newACAnschlussPlanUnterverteilungItem Is Nothing Then Exit Sub
        p_newACAnschlussPlanUnterverteilungItem.ID = Me.getNextUnterverteilungID()

        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then
            Me.m_arrACAnschlussplanUnterverteilungItem = New List(Of ItemUnterverteilung)
        End If
        Me.m_arrACAnschlussplanUnterverteilungItem.Add(p_newACAnschlussPlanUnterverteilungItem)

    End Sub
    ''' <summary>
    ''' p_ID is used as a list position for RemoveAt, not matched against item IDs. A position
    ''' outside the list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub removeLastACAnschlussPlanUnterverteilungItem(ByVal p_ID As Integer)
        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then Exit Sub
        Me.m_arrACAnschlussplanUnterverteilungItem.RemoveAt(p_ID)

    End Sub

    ''' <summary>
    ''' Returns the smallest non-negative integer not used as an ID by any inverter item. It tries
    ''' 0, 1, 2 and so on, checking the whole list for each candidate; for example, IDs 0, 1 and 3
    ''' in use give 2. An absent list gives 0.
    ''' </summary>
    Public Function getNextWechselrichterID() As Integer
        Dim idFound As Boolean
        Dim id As Integer

        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then
            Return 0
        End If

        For id = 0 To Integer.MaxValue
            idFound = False
            ' üperprüfen, ob es die id schon gibt
            For Each el As Item In Me.m_arrACAnschlussplanWechselrichterItem
                If el.ID = id Then
                    idFound = True

                    Exit For
                End If
            Next
            ' wenn id noch nicht vorhanden ist, dann kann sie zurückgegeben werden
            If idFound = False Then
                Return id
            End If
        Next

        'überlauf?
        Return 0

    End Function

    ''' <summary>
    ''' Same lowest-free-ID search over the sub-distribution items, so an ID freed by a removal is
    ''' handed out again by the next add.
    ''' </summary>
    Public Function getNextUnterverteilungID() As Integer
        Dim idFound As Boolean
        Dim id As Integer

        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then
            Return 0
        End If

        For id = 0 To Integer.MaxValue
            idFound = False
            ' üperprüfen, ob es die id schon gibt
            For Each el As Item In Me.m_arrACAnschlussplanUnterverteilungItem
                If el.ID = id Then
                    idFound = True
                    Exit For
                End If
            Next
            ' wenn id noch nicht vorhanden ist, dann kann sie zurückgegeben werden
            If idFound = False Then
                Return id
            End If
        Next

        'überlauf?
        Return 0

    End Function

    ''' <summary>
    ''' Sets the AnPhase flags of every inverter based on its feed-phase count. Each placement reads
    ''' the current phase loads from the flags of all items, including items not yet placed in this
    ''' run, so the flags carried on entry affect the result. p_Maximaleschieflast_VA is the allowed
    ''' difference between phases. When the whole plant's rating is within it, the simple placement
    ''' is used; otherwise three-phase, then two-phase, then single-phase inverters are placed in
    ''' that order.
    ''' </summary>
    Public Sub erstelleAnschlussplan(ByVal p_Maximaleschieflast_VA As Double)
        Dim dreiphasigeLeistung_W As Double
        Dim einphasigeLeistung_W As Double
        Dim gesamtLeistung_W As Double

        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Exit Sub

        gesamtLeistung_W = 0.0
        einphasigeLeistung_W = 0.0
        dreiphasigeLeistung_W = 0.0

        For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            ' Every inverter counts toward the total, but only one- and three-phase units are also
            ' summed separately, so a two-phase unit appears in the total alone.
            gesamtLeistung_W += acWR.Wechselrichter.PacNenn_VA
            If acWR.Wechselrichter.AnzahlEinspeisePhasen = 1 Then einphasigeLeistung_W += acWR.Wechselrichter.PacNenn_VA
            If acWR.Wechselrichter.AnzahlEinspeisePhasen = 3 Then dreiphasigeLeistung_W += acWR.Wechselrichter.PacNenn_VA
        Next

        ' When the whole plant's rating is within the permitted unbalance, any split is
        ' acceptable. Three-phase inverters get all phases, two-phase ones the two least-loaded
        ' phases, and single-phase ones the least-loaded phase.
        If gesamtLeistung_W <= p_Maximaleschieflast_VA Then
            For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                If acWR.Wechselrichter.AnzahlEinspeisePhasen = 3 Then
                    acWR.AnPhase1 = True
                    acWR.AnPhase2 = True
                    acWR.AnPhase3 = True
                ElseIf acWR.Wechselrichter.AnzahlEinspeisePhasen = 2 Then
                    Me.addZweiPhasigeWechselricheraufPhaseMitGeringsterLast(acWR)
                Else
                    Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(acWR)
                End If
            Next
        Else
            ' Three-phase inverters are placed first; they load all phases equally and give a
            ' balanced base for the units placed after them.
            For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                If acWR.Wechselrichter.AnzahlEinspeisePhasen = 3 Then
                    Me.addPhaseAlleDreiZusammen(acWR)
                End If
            Next

            ' Two-phase units come next, each on the two least loaded phases as they stand after
            ' the previous placement.
            For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                If acWR.Wechselrichter.AnzahlEinspeisePhasen = 2 Then
                    Me.addZweiPhasigeWechselricheraufPhaseMitGeringsterLast(acWR)
                End If
            Next

            ' Schieflast verringern
            If einphasigeLeistung_W > 0 Then
                ' If all single-phase units together stay within the limit, each one goes onto the
                ' currently least loaded phase, in list order.
                If einphasigeLeistung_W <= p_Maximaleschieflast_VA Then
                    For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                        If acWR.Wechselrichter.AnzahlEinspeisePhasen = 1 Then
                            Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(acWR)
                        End If
                    Next
                Else
                    ' Otherwise inverters are placed in groups of three distinct items that
                    ' istAngeschlossen reports as not yet connected. Placing the three one after
                    ' another on the least loaded phase tends to spread each group across the
                    ' three phases. Which items this covers depends on what istAngeschlossen
                    ' reports after a placement.
                    For Each acWR1 As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                        If Not acWR1.istAngeschlossen() Then
                            For Each acWR2 As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                                If Not acWR2.istAngeschlossen() AndAlso Not ItemWechselrichter.Equals(acWR1, acWR2) Then
                                    For Each acWR3 As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                                        If Not acWR1.istAngeschlossen() And Not acWR2.istAngeschlossen() And Not acWR3.istAngeschlossen() Then
                                            ' Equality here uses ItemWechselrichter.Equals, so it
                                            ' excludes equal items as well as the same reference.
                                            If Not ItemWechselrichter.Equals(acWR1, acWR3) And Not ItemWechselrichter.Equals(acWR2, acWR3) Then
                                                Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(acWR1)
                                                Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(acWR2)
                                                Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(acWR3)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next

                    ' Die Schieflast ist immer noch zu hoch, deshalb den größten WR heraussuchen
                    For Each acWR1 As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                        ' Each pass of the outer loop places the largest remaining unconnected
                        ' inverter by PacNenn_VA, so leftovers go largest first. For example,
                        ' remaining units of 5000 and 3000 VA are placed as 5000, then 3000. The
                        ' outer loop only limits the number of passes to the list length.
                        Dim maxWR As ItemWechselrichter = Nothing
                        For Each acWR2 As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
                            If Not acWR2.istAngeschlossen() Then
                                If maxWR Is Nothing Then
                                    maxWR = acWR2
                                End If
                                ' The strict greater-than keeps the first of several equally rated
                                ' units.
                                If acWR2.Wechselrichter.PacNenn_VA > maxWR.Wechselrichter.PacNenn_VA Then
                                    maxWR = acWR2
                                End If
                            End If
                        Next
                        If maxWR IsNot Nothing Then
                            Me.addEinphasigenWechselricheraufPhaseMitGeringsterLast(maxWR)
                        End If
                    Next
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Puts the item on exactly one phase, the least loaded one at this moment. Ties go to phase 1,
    ''' then 2, then 3, so loads of 2000, 1000 and 1000 W pick phase 2. The item's own current flags
    ''' count in those loads, so a phase it already sits on looks heavier. Clearing the other two
    ''' flags drops any previous placement.
    ''' </summary>
    Public Sub addEinphasigenWechselricheraufPhaseMitGeringsterLast(ByRef p_item As ItemWechselrichter)
        Dim einsMinimal As Double
        Dim zweiMinimal As Double
        Dim dreiMinimal As Double
        Dim minimalerWert As Double

        einsMinimal = Me.getLeistungVonPhaseEins_W
        zweiMinimal = Me.getLeistungVonPhaseZwei_W
        dreiMinimal = Me.getLeistungVonPhaseDrei_W

        minimalerWert = Math.Min(Math.Min(einsMinimal, zweiMinimal), dreiMinimal)
        If minimalerWert = einsMinimal Then
            p_item.AnPhase1 = True
            p_item.AnPhase2 = False
            p_item.AnPhase3 = False
        ElseIf minimalerWert = zweiMinimal Then
            p_item.AnPhase1 = False
            p_item.AnPhase2 = True
            p_item.AnPhase3 = False
        ElseIf minimalerWert = dreiMinimal Then
            p_item.AnPhase1 = False
            p_item.AnPhase2 = False
            p_item.AnPhase3 = True


        End If
    End Sub
    ''' <summary>
    ''' Puts the item on two phases: first the least loaded one, then the lower of the other two.
    ''' After the first flag is set and the others are cleared, the two remaining loads are read
    ''' again, which removes the item's own earlier share from them. Ties prefer the lower-numbered
    ''' phase. For example, loads of 0, 500 and 300 W put the item on phases 1 and 3.
    ''' </summary>
    Public Sub addZweiPhasigeWechselricheraufPhaseMitGeringsterLast(ByRef p_item As ItemWechselrichter)
        Dim einsMinimal As Double
        Dim zweiMinimal As Double
        Dim dreiMinimal As Double
        Dim minimalerWert As Double

        einsMinimal = Me.getLeistungVonPhaseEins_W
        zweiMinimal = Me.getLeistungVonPhaseZwei_W
        dreiMinimal = Me.getLeistungVonPhaseDrei_W

        minimalerWert = Math.Min(Math.Min(einsMinimal, zweiMinimal), dreiMinimal)
        If minimalerWert = einsMinimal Then
            p_item.AnPhase1 = True
            p_item.AnPhase2 = False
            p_item.AnPhase3 = False
            zweiMinimal = Me.getLeistungVonPhaseZwei_W
            dreiMinimal = Me.getLeistungVonPhaseDrei_W
            If zweiMinimal <= dreiMinimal Then
                p_item.AnPhase2 = True
            Else
                p_item.AnPhase3 = True
            End If
        ElseIf minimalerWert = zweiMinimal Then
            p_item.AnPhase1 = False
            p_item.AnPhase2 = True
            p_item.AnPhase3 = False
            einsMinimal = Me.getLeistungVonPhaseEins_W
            dreiMinimal = Me.getLeistungVonPhaseDrei_W
            If einsMinimal <= dreiMinimal Then
                p_item.AnPhase1 = True
            Else
                p_item.AnPhase3 = True
            End If
        ElseIf minimalerWert = dreiMinimal Then
            p_item.AnPhase1 = False
            p_item.AnPhase2 = False
            p_item.AnPhase3 = True
            einsMinimal = Me.getLeistungVonPhaseEins_W
            zweiMinimal = Me.getLeistungVonPhaseZwei_W
            If einsMinimal <= zweiMinimal Then
                p_item.AnPhase1 = True
            Else
                p_item.AnPhase2 = True
            End If

        End If
    End Sub
    ''' <summary>
    ''' Flags all three phases, so the power getters then give each phase a third of the rating.
    ''' </summary>
    Public Sub addPhaseAlleDreiZusammen(ByRef p_item As ItemWechselrichter)
        p_item.AnPhase1 = True
        p_item.AnPhase2 = True
        p_item.AnPhase3 = True
    End Sub


    ''' <summary>
    ''' Sums each inverter's share on phase 1, which is PacNenn_VA divided by its feed-phase count.
    ''' A 6000 VA three-phase unit adds 2000, a 4000 VA two-phase unit on phase 1 adds 2000, and a
    ''' 3000 VA single-phase unit adds 3000. Only the flags decide which units count, so the result
    ''' follows the last placement.
    ''' </summary>
    Public Function getLeistungVonPhaseEins_W() As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0.0
        Dim rückgabe As Double = 0.0

        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase1 Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If
        Next

        Return rückgabe
    End Function

    ''' <summary>
    ''' Same share rule for phase 2.
    ''' </summary>
    Public Function getLeistungVonPhaseZwei_W() As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        Dim rückgabe As Double = 0


        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase2 Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If
        Next
        Return rückgabe
    End Function


    ''' <summary>
    ''' Same share rule for phase 3.
    ''' </summary>
    Public Function getLeistungVonPhaseDrei_W() As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        Dim rückgabe As Double = 0
        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase3 Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If
        Next


        Return rückgabe
    End Function


    ''' <summary>
    ''' Returns True once any phase carries power, meaning some inverter with a positive rating has
    ''' a phase flag set.
    ''' </summary>
    Public Function sindWechselrichterVerschalten() As Boolean
        Dim summe As Double
        summe = Me.getLeistungVonPhaseEins_W + Me.getLeistungVonPhaseZwei_W + Me.getLeistungVonPhaseDrei_W
        If summe > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ' gibt die maximale Leistungs-Differenz von zwei Phasen zurück
    ''' <summary>
    ''' gibt die maximale Leistungs-differenz von zwei Phasen zurück 
    ''' </summary>
    ''' <remarks>es wird ermittelt, welche zwei Phasen max. aufeinander ausgewogenheitstechnisch haben und die Differenz davon zurückgegeben
    ''' </remarks>
    Public Function getSchieflastVonAllenPhasen_W() As Double
        ' Returns the difference between the most and the least loaded phase; maxLeistung holds
        ' the smallest load. For example, 3000, 1000 and 2000 W give 3000 - 1000 = 2000 W.
        Dim phaseEinsLeistung_W As Double
        Dim phaseZweiLeistung_W As Double
        Dim phaseDreiLeistung_W As Double
        Dim maxLeistung As Double


        phaseEinsLeistung_W = Me.getLeistungVonPhaseEins_W()
        phaseZweiLeistung_W = Me.getLeistungVonPhaseZwei_W()
        phaseDreiLeistung_W = Me.getLeistungVonPhaseDrei_W()

        maxLeistung = Math.Min(Math.Min(phaseEinsLeistung_W, phaseZweiLeistung_W), phaseDreiLeistung_W)

        Return Math.Max(Math.Max(phaseEinsLeistung_W, phaseZweiLeistung_W), phaseDreiLeistung_W) - maxLeistung
    End Function

    ''' <summary>
    ''' p_Wechselrichterindex is matched against item IDs, not list positions. Only the first
    ''' matching item changes, and an unknown ID changes nothing. Passing -1 takes the inverter out
    ''' of every sub-distribution grouping.
    ''' </summary>
    Public Sub addWechselrichterZuUnterverteilung(ByVal p_Wechselrichterindex As Integer, ByVal p_UnterVerteilungindex As Integer)
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Exit Sub

        For Each acWechselrichterItem As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If acWechselrichterItem.ID = p_Wechselrichterindex Then
                acWechselrichterItem.Unterverteilung = p_UnterVerteilungindex
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search by ID that returns the first match, or Nothing when the list is Nothing or no
    ''' item has that ID.
    ''' </summary>
    Public Function getACAnschlussPlanItemWechselrichterByID(ByVal p_ID As Integer) As ItemWechselrichter
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return Nothing
        Dim item As ItemWechselrichter = Nothing

        For Each acWechselrichterItem As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If acWechselrichterItem.ID = p_ID Then
                item = acWechselrichterItem
                Exit For
            End If
        Next
        Return item
    End Function

    ''' <summary>
    ''' Same search over the sub-distribution items.
    ''' </summary>
    Public Function getACAnschlussPlanItemUnterverteilungByID(ByVal p_ID As Integer) As ItemUnterverteilung
        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then Return Nothing
        Dim item As ItemUnterverteilung = Nothing

        For Each acUnterverteilungItem As ItemUnterverteilung In Me.m_arrACAnschlussplanUnterverteilungItem
            If acUnterverteilungItem.ID = p_ID Then
                item = acUnterverteilungItem
                Exit For
            End If
        Next
        Return item
    End Function

    ''' <summary>
    ''' Resets the count and drops both lists; the main line and GesamtSpannungsabfall are kept.
    ''' Later adds recreate the lists and start the IDs again at 0.
    ''' </summary>
    Public Sub clear()
        Me.maxAnzahlUnterverteilungen = 0
        If Me.m_arrACAnschlussplanWechselrichterItem IsNot Nothing Then
            Me.m_arrACAnschlussplanWechselrichterItem = Nothing
        End If

        If Me.m_arrACAnschlussplanUnterverteilungItem IsNot Nothing Then
            Me.m_arrACAnschlussplanUnterverteilungItem = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns the distinct sub-distribution numbers used by inverters, in first-seen order, with
    ''' -1 left out. For example, Unterverteilung values 2, -1, 0, 2 give {2, 0}. It returns Nothing
    ''' when the inverter list is Nothing, and an empty array when no inverter is assigned.
    ''' </summary>
    Public Function getUnterverteilungen() As Integer()
        Dim list As ArrayList
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then
            Return Nothing
        Else
            list = New ArrayList
        End If

        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem

            If Not el.Unterverteilung = -1 And Not list.IndexOf(el.Unterverteilung) <> -1 Then
                list.Add(el.Unterverteilung)
            End If

        Next
        Return list.ToArray(GetType(Integer))

    End Function

#Region "leistung_uv"
    ''' <summary>
    ''' Phase-1 power within one sub-distribution, using the same share rule as
    ''' getLeistungVonPhaseEins_W. A p_UV_ID of -1 selects the inverters with no sub-distribution.
    ''' </summary>
    Public Function getLeistungPhaseEinsPro_UV(ByVal p_UV_ID As Integer) As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0.0
        Dim rückgabe As Double = 0.0

        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase1 And el.Unterverteilung = p_UV_ID Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If
        Next

        Return rückgabe
    End Function

    ''' <summary>
    ''' Same filter for phase 2.
    ''' </summary>
    Public Function getLeistungPhaseZweiPro_UV(ByVal p_UV_ID As Integer) As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        Dim rückgabe As Double = 0


        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase2 And el.Unterverteilung = p_UV_ID Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If

        Next
        Return rückgabe
    End Function


    ''' <summary>
    ''' Same filter for phase 3.
    ''' </summary>
    Public Function getLeistungPhaseDreiPro_UV(ByVal p_UV_ID As Integer) As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        Dim rückgabe As Double = 0
        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase3 And el.Unterverteilung = p_UV_ID Then
                rückgabe += el.Wechselrichter.PacNenn_VA / el.Wechselrichter.AnzahlEinspeisePhasen
            End If
        Next


        Return rückgabe
    End Function

#End Region


#Region "Wechselrichtersicherungenanalyse"

    ''' <summary>
    ''' Returns the largest inverter AC fuse among the inverters in the given sub-distribution. It
    ''' returns 0 when the list is Nothing, and Double.MinValue when the list exists but no inverter
    ''' matches.
    ''' </summary>
    Public Function getMaximaleWRsicherunginUV(ByVal p_UV_ID As Integer) As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0.0
        Dim Vorsicherung As Double = Double.MinValue
        Dim t_vorsicherung As Double
        For Each acWechselrichterItem As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If acWechselrichterItem.Unterverteilung = p_UV_ID Then
                t_vorsicherung = acWechselrichterItem.getWechselrichterACSicherung
                If t_vorsicherung > Vorsicherung Then
                    Vorsicherung = t_vorsicherung
                End If
            End If
        Next
        Return Vorsicherung
    End Function
    ''' <summary>
    ''' The main fuse of one sub-distribution is selective to its largest inverter fuse and at least
    ''' the largest per-phase sum of inverter fuses within it.
    ''' </summary>
    Public Function getHauptsicherungInUV(ByVal p_UV_ID As Integer) As Double
        Return Me.getSelectiveSicherung(Me.getMaximaleWRsicherunginUV(p_UV_ID), Me.getSummeMaximumPhaseWRsicherunginUV(p_UV_ID))
    End Function

    ''' <summary>
    ''' Sums the inverter fuses per phase inside the sub-distribution and returns the heaviest
    ''' phase; a three-phase inverter adds its fuse to all three sums. For example, two single-phase
    ''' 16 A fuses on phase 1 plus a three-phase 20 A fuse give sums of 52, 20 and 20, so the result
    ''' is 52.
    ''' </summary>
    Public Function getSummeMaximumPhaseWRsicherunginUV(ByVal p_UV_ID As Integer) As Double
        Dim e1 As Double
        Dim e2 As Double
        Dim e3 As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0.0

        e1 = 0
        e2 = 0
        e3 = 0
        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If el.AnPhase1 And el.Unterverteilung = p_UV_ID Then
                e1 += el.getWechselrichterACSicherung
            End If
            If el.AnPhase2 And el.Unterverteilung = p_UV_ID Then
                e2 += el.getWechselrichterACSicherung
            End If
            If el.AnPhase3 And el.Unterverteilung = p_UV_ID Then
                e3 += el.getWechselrichterACSicherung
            End If


        Next
        Return Math.Max(Math.Max(e1, e2), e3)
    End Function

    ''' <summary>
    ''' Same per-phase fuse sum across all inverters, whatever their sub-distribution. It is used
    ''' for the main fuse when sub-distributions exist.
    ''' </summary>
    Public Function getSummeMaximumPhaseWRsicherungAnHV() As Double
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0.0
        Dim e1 As Double = 0
        Dim e2 As Double = 0
        Dim e3 As Double = 0

        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem

            If el.AnPhase1 Then
                e1 += el.getWechselrichterACSicherung
            End If
            If el.AnPhase2 Then
                e2 += el.getWechselrichterACSicherung
            End If
            If el.AnPhase3 Then
                e3 += el.getWechselrichterACSicherung
            End If

        Next
        Return Math.Max(Math.Max(e1, e2), e3)
    End Function
    ''' <summary>
    ''' Adds the main fuses of all used sub-distributions. The result is 0 when the inverter list is
    ''' Nothing or no inverter is assigned.
    ''' </summary>
    Public Function getSummeHauptSicherunginUVS() As Double
        Dim vorsicherung As Double
        Dim uv_array() As Integer
        Dim uvarraywert As Integer

        uv_array = Me.getUnterverteilungen()
        If uv_array Is Nothing Then
            Return 0.0
        End If
        vorsicherung = 0.0
        For Each uvarraywert In uv_array
            vorsicherung += Me.getHauptsicherungInUV(uvarraywert)

        Next
        Return vorsicherung

    End Function

    ''' <summary>
    ''' Returns the largest main fuse over the used sub-distributions, starting from 0. When no
    ''' inverter is assigned to any sub-distribution, it falls back to the largest fuse among
    ''' unassigned inverters.
    ''' </summary>
    Public Function getMaxHauptSicherungInUVS() As Double
        Dim vorsicherung_max As Double
        Dim UV_array As Integer()
        Dim uvarrayindex As Integer
        Dim uvarraywert As Integer

        UV_array = Me.getUnterverteilungen()
        If UV_array Is Nothing OrElse UV_array.GetLength(0) = 0 Then
            Return Me.getMaximaleWRsicherunginUV(-1)
        End If
        vorsicherung_max = 0.0
        For uvarrayindex = 0 To UV_array.Length - 1
            uvarraywert = UV_array(uvarrayindex)
            If uvarraywert = 0 Then
                If Me.getHauptsicherungInUV(uvarraywert) > vorsicherung_max Then
                    vorsicherung_max = Me.getHauptsicherungInUV(uvarraywert)
                End If
            Else
                If Me.getHauptsicherungInUV(uvarraywert) > vorsicherung_max Then
                    vorsicherung_max = Me.getHauptsicherungInUV(uvarraywert)
                End If
            End If
        Next
        Return vorsicherung_max
    End Function
    ''' <summary>
    ''' Picks a standard rating from Konstanten.c_Sicherungsstufen, walked in table order, that is
    ''' selective to p_MaxVorsicherung and at least p_SummeNennstromVorsicherungKnoten. If either
    ''' input is at or above the last step, the last step is returned. Otherwise the first loop
    ''' counts steps at or above the upstream fuse and takes the first that reaches 1.6 times it, or
    ''' the third such step, whichever comes first. If that step also covers the node sum it is
    ''' returned; if not, the first step above the sum is returned.
    ''' </summary>
    Private Function getSelectiveSicherung(ByVal p_MaxVorsicherung As Double, ByVal p_SummeNennstromVorsicherungKnoten As Double) As Double
        Dim num_VS As Integer
        Dim AbachLimit As Double
        Dim AbachUeberlauf As Double
        Dim StandardsicherungsNennwert As Double
        Dim selektiveSicherung As Double

        num_VS = 0
        ' Example with steps 16, 20, 25, 32 and an upstream fuse of 16 A: the limit is 25.6. Steps
        ' 16 and 20 qualify but fall short and raise num_VS to 2, so 25 is taken as the third
        ' qualifying step. With a p_MaxVorsicherung of 0, the first step is taken.
        AbachLimit = 1.6 * p_MaxVorsicherung
        selektiveSicherung = 0.0

        If p_MaxVorsicherung >= CDbl(Konstanten.c_Sicherungsstufen(Konstanten.c_Sicherungsstufen.GetLength(0) - 1)) Then
            Return CDbl(Konstanten.c_Sicherungsstufen(Konstanten.c_Sicherungsstufen.GetLength(0) - 1))
        End If
        If p_SummeNennstromVorsicherungKnoten >= CDbl(Konstanten.c_Sicherungsstufen(Konstanten.c_Sicherungsstufen.GetLength(0) - 1)) Then
            Return CDbl(Konstanten.c_Sicherungsstufen(Konstanten.c_Sicherungsstufen.GetLength(0) - 1))
        End If

        For Each sicherungsstufe As Decimal In Konstanten.c_Sicherungsstufen
            StandardsicherungsNennwert = CDbl(sicherungsstufe)
            If StandardsicherungsNennwert >= p_MaxVorsicherung Then
                If num_VS = 2 OrElse StandardsicherungsNennwert >= AbachLimit Then
                    selektiveSicherung = StandardsicherungsNennwert
                    Exit For
                End If
                num_VS += 1
            End If
        Next

        ' Continuing the example with a node sum of 30: 25 does not cover it, so the second loop
        ' returns 32, the first step strictly above 30.
        If selektiveSicherung >= p_SummeNennstromVorsicherungKnoten Then
            Return selektiveSicherung
        End If

        For Each sicherungsstufe As Decimal In Konstanten.c_Sicherungsstufen
            StandardsicherungsNennwert = CDbl(sicherungsstufe)
            If StandardsicherungsNennwert > p_SummeNennstromVorsicherungKnoten Then
                Return StandardsicherungsNennwert
            End If
        Next
        Return AbachUeberlauf

    End Function
#End Region


#Region "Wechselrichter"
    ''' <summary>
    ''' p_WR_ID must name an existing inverter, because the lookup result is used directly.
    ''' </summary>
    Public Function getMinimalerQueschnittACWechselrichter_mm2(ByVal p_WR_ID As Integer) As Double
        Return Me.getACAnschlussPlanItemWechselrichterByID(p_WR_ID).getMinimalerQueschnittAC_AbWR_qmm
    End Function
#End Region

#Region "Hauptleitung"

    ''' <summary>
    ''' The main-line current is the power of the most loaded phase divided by 230, the same figure
    ''' as getMaximalenACStrom.
    ''' </summary>
    Public Function getMaximalenACStromHauptleitung() As Double
        Return Me.getMaximaleACLeistungHauptleitung_W / 230.0
    End Function
    Public Function getMaximaleACLeistungHauptleitung_W() As Double
        Return Math.Max(Math.Max(Me.getLeistungVonPhaseEins_W, Me.getLeistungVonPhaseZwei_W), Me.getLeistungVonPhaseDrei_W())
    End Function

#End Region

#Region "Analyse"

    ''' <summary>
    ''' Counts list entries, so inverters on no sub-distribution are included.
    ''' </summary>
    Public Function getAnzahlBenutzterWechselrichter() As Integer
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        Return Me.m_arrACAnschlussplanWechselrichterItem.Count
    End Function
    ''' <summary>
    ''' Counts the distinct non-negative Unterverteilung values that have at least one inverter. It
    ''' returns 0 for an absent or empty list.
    ''' </summary>
    Public Function getAnzahlBenutzteUnterverteilungen() As Integer
        Dim unterverteilungenliste As ArrayList = Nothing
        Dim anzahl_wr_in_uv As Integer
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If Me.getUnterverteilungen() Is Nothing Then
                anzahl_wr_in_uv = 0
                Return anzahl_wr_in_uv
            End If

            If unterverteilungenliste Is Nothing Then
                unterverteilungenliste = New ArrayList

            End If
            If acWR.Unterverteilung < 0 Then Continue For

            If unterverteilungenliste.IndexOf(acWR.Unterverteilung) = -1 AndAlso Me.getAnzahlWechselrichterInUnterverteilung(acWR.Unterverteilung) > 0 Then
                unterverteilungenliste.Add(acWR.Unterverteilung)

            End If

        Next
        If unterverteilungenliste Is Nothing Then

            Return 0
        End If
        Return unterverteilungenliste.Count
    End Function

    ''' <summary>
    ''' Counts inverters whose Unterverteilung is exactly -1, one entry per inverter. Other negative
    ''' values are not counted here.
    ''' </summary>
    Public Function getAnzahlWechselrichternichtanUVAngeschlossen() As Integer
        Dim unterverteilungenliste As ArrayList = Nothing
        Dim anzahl_wr_in_uv As Integer
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If Me.getUnterverteilungen() Is Nothing Then
                anzahl_wr_in_uv = 0
                Return anzahl_wr_in_uv
            End If
            If unterverteilungenliste Is Nothing Then
                unterverteilungenliste = New ArrayList
            End If
            If acWR.Unterverteilung = -1 Then
                ' wenn WR nicht beschalten, dann wird er zur gelisteten Anzahl hinzugefügt
                unterverteilungenliste.Add(acWR.Unterverteilung)
            End If
        Next
        If unterverteilungenliste Is Nothing Then
            Return 0
        End If
        Return unterverteilungenliste.Count
    End Function


    ''' <summary>
    ''' Gibt die Anzahl der WR in einer Unterverteilung zurück
    ''' </summary>
    Public Function getAnzahlWechselrichterInUnterverteilung(ByVal p_UV_ID As Integer) As Integer
        Dim anzahl As Integer
        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return 0
        anzahl = 0
        For Each acWR As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If acWR.Unterverteilung = p_UV_ID Then
                anzahl += 1
            End If
        Next
        Return anzahl
    End Function

    ''' <summary>
    ''' Cable length of the first sub-distribution item with that ID, or 0 when none matches or the
    ''' list is Nothing.
    ''' </summary>
    Public Function getKabellaengeAbUV_m(ByVal p_UV_ID As Integer) As Double
        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then
            Return 0.0
        End If
        For Each ac_uv As ItemUnterverteilung In Me.m_arrACAnschlussplanUnterverteilungItem
            If ac_uv.ID = p_UV_ID Then
                Return ac_uv.KabelLaenge_m
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Material of the first matching sub-distribution item, or Nothing. The cross-section search
    ''' dereferences it, so the sub-distribution must exist and have a material.
    ''' </summary>
    Public Function getKabelmaterialAbUV_m(ByVal p_UV_ID As Integer) As Kabelmaterial
        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then Return Nothing
        For Each ac_uv As ItemUnterverteilung In Me.m_arrACAnschlussplanUnterverteilungItem
            If ac_uv.ID = p_UV_ID Then
                Return ac_uv.KabelMaterial
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Laying method of the first matching sub-distribution item, or Nothing when none matches.
    ''' </summary>
    Public Function getKabelmverlegeartAbUV_m(ByVal p_UV_ID As Integer) As KabelVerlegeart
        If Me.m_arrACAnschlussplanUnterverteilungItem Is Nothing Then Return Nothing
        For Each ac_uv As ItemUnterverteilung In Me.m_arrACAnschlussplanUnterverteilungItem
            If ac_uv.ID = p_UV_ID Then
                Return ac_uv.KabelVerlegeart
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Walks c_KabelQuerschnittStufen in table order and returns the first cross-section of at
    ''' least p_minQuerschnitt that passes two checks for this sub-distribution: the voltage drop
    ''' over the out-and-return length, and the current capacity from NormVorgaben. It returns 0
    ''' when no step passes. The allowed drop percentage is looked up from the heaviest phase power
    ''' of the sub-distribution and turned into a fraction.
    ''' </summary>
    Public Function getMinimalerQueschnittAC_AbUV_qmm(ByVal p_UV_ID As Integer, Optional ByVal p_minQuerschnitt As Double = 1.5) As Double
        Dim maxStrom_A As Double
        Dim maxSpannungsabfall As Double
        Dim kabelQuerschnitt_qmm As Double
        Dim t_Strombelastbarkeit_A As Double
        Dim index_KabelQuerschnittStufen As Integer
        Dim Querschnittsdichte As Double

        maxStrom_A = Me.getMaximalenACStromProUV(p_UV_ID)

        maxSpannungsabfall = CDbl(NormVorgaben.getMaximaleSpannungsabfall_prozent(New Decimal(Me.getMaximalenACLeistungProUV(p_UV_ID))) / 100)
        t_Strombelastbarkeit_A = 0.0

        For index_KabelQuerschnittStufen = 0 To Galnelio.Berechnung.Elektrik.Konstanten.c_KabelQuerschnittStufen.Length - 1
            kabelQuerschnitt_qmm = CDbl(Galnelio.Berechnung.Elektrik.Konstanten.c_KabelQuerschnittStufen(index_KabelQuerschnittStufen))
            If kabelQuerschnitt_qmm >= p_minQuerschnitt Then

                ' Voltage drop in volts for two conductors is 2 × length / (area × conductivity) ×
                ' current. With 20 m, 20 A, 2.5 mm² and a conductivity of 56 this is 40 / 140 × 20
                ' ≈ 5.7 V, which passes an allowed 3 % of 230, that is 6.9 V.
                Querschnittsdichte = 2.0 * Me.getKabellaengeAbUV_m(p_UV_ID) / (kabelQuerschnitt_qmm * CDbl(Me.getKabelmaterialAbUV_m(p_UV_ID).Kappa_m_pro_ohm_qmm)) * maxStrom_A

                If Querschnittsdichte <= maxSpannungsabfall * 230.0 Then
                    t_Strombelastbarkeit_A = CDbl(NormVorgaben.getStrombelastbarkeit_A(Me.getKabelmaterialAbUV_m(p_UV_ID), Me.getKabelmverlegeartAbUV_m(p_UV_ID), New Decimal(kabelQuerschnitt_qmm)))
                    ' Capacity is checked only for sections that already meet the drop limit, and
                    ' the first section that meets both is returned.
                    If t_Strombelastbarkeit_A >= maxStrom_A Then
                        Return kabelQuerschnitt_qmm
                    End If
                End If

            Else
                Continue For
            End If
        Next

        Return 0.0

    End Function

#End Region


    ''' <summary>
    ''' Same search for the main line, using the whole plant's heaviest phase power and current and
    ''' m_Hauptleitung's length, material and laying method. m_Hauptleitung and its KabelMaterial
    ''' must be set.
    ''' </summary>
    Public Function getMinimalerQueschnittAC_AbHV_qmm(Optional ByVal p_minQuerschnitt As Double = 1.5) As Double
        Dim maxStrom_A As Double
        Dim maxSpannungsabfall As Double
        Dim kabelQuerschnitt_qmm As Double
        Dim t_Strombelastbarkeit_A As Double
        Dim index_KabelQuerschnittStufen As Integer
        Dim t_Querschnittsdichte As Double

        maxStrom_A = Me.getMaximalenACStrom()

        maxSpannungsabfall = CDbl(NormVorgaben.getMaximaleSpannungsabfall_prozent(New Decimal(Me.getMaximalenACLeistung())) / 100)
        t_Strombelastbarkeit_A = 0.0

        For index_KabelQuerschnittStufen = 0 To Galnelio.Berechnung.Elektrik.Konstanten.c_KabelQuerschnittStufen.Length - 1
            kabelQuerschnitt_qmm = CDbl(Galnelio.Berechnung.Elektrik.Konstanten.c_KabelQuerschnittStufen(index_KabelQuerschnittStufen))
            If kabelQuerschnitt_qmm >= p_minQuerschnitt Then

                t_Querschnittsdichte = 2.0 * Me.m_Hauptleitung.KabelLaenge_m / (kabelQuerschnitt_qmm * CDbl(Me.m_Hauptleitung.KabelMaterial.Kappa_m_pro_ohm_qmm)) * maxStrom_A


                If t_Querschnittsdichte <= maxSpannungsabfall * 230.0 Then
                    t_Strombelastbarkeit_A = CDbl(NormVorgaben.getStrombelastbarkeit_A(Me.m_Hauptleitung.KabelMaterial, Me.m_Hauptleitung.KabelVerlegeart, New Decimal(kabelQuerschnitt_qmm)))
                    If t_Strombelastbarkeit_A >= maxStrom_A Then
                        Return kabelQuerschnitt_qmm
                    End If
                End If

            Else
                Continue For
            End If
        Next

        Return 0.0

    End Function

    ' gibt die IDs der Unterverteilungen, die von Wechselrichtern beschalten sind, zurück
    Public Function getUnterverteilungIDsBeschaltet() As Integer()
        ' Same result as getUnterverteilungen: the distinct values other than -1 in first-seen
        ' order, and Nothing when the inverter list is Nothing.
        Dim rückgabe As ArrayList = Nothing

        If Me.m_arrACAnschlussplanWechselrichterItem Is Nothing Then Return Nothing

        rückgabe = New ArrayList
        For Each el As ItemWechselrichter In Me.m_arrACAnschlussplanWechselrichterItem
            If Not el.Unterverteilung = -1 And Not rückgabe.IndexOf(el.Unterverteilung) <> -1 Then
                rückgabe.Add(el.Unterverteilung)
            End If
        Next


        Return rückgabe.ToArray(GetType(Integer))
    End Function

#End Region


End Class
End Namespace
