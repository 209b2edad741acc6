Imports Galnelio.Berechnung
Imports Galnelio.Typ
Imports Galnelio.Typ.PVModul
Imports Galnelio.Typ.Wechselrichter
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace Kombination
''' <summary>
''' Holds the module and inverter combinations of a multi-roof design and serializes them through
''' IXmlSerializable.
''' </summary>
Public Class DataList
    Implements System.Xml.Serialization.IXmlSerializable


#Region "Membervariablen"

    ''' <summary>
    ''' Stays Nothing until an add, ReadXml or getKombinationen creates it, and Clear sets it back
    ''' to Nothing.
    ''' </summary>
    Dim m_listKombinationen As List(Of Data)

#End Region


#Region "IXmlSerializable"

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    'Einlesen
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        Dim v_nodeName As String
        Dim o_KombiData As Data
        Dim v_ZaehlerKombinationen As Integer
        Dim v_KombiNodeName As String
        Dim v_UnterElementName As String

        ' Leeres Element überspringen
        If reader.IsEmptyElement Then
            ' ReadElementString consumes the empty element, leaving the list unchanged.
            reader.ReadElementString()
            Return
        End If

        ' 1. Kopfdaten einlesen
        v_nodeName = reader.LocalName
        ' The outer element name is taken from the document, so the loop below ends at its
        ' matching end tag whatever the name is.
        reader.ReadStartElement(v_nodeName)

        ' 2. Kombinationen einlesen
        Do Until reader.LocalName = v_nodeName And reader.NodeType = Xml.XmlNodeType.EndElement

            ' Whitespace and other non-element nodes are stepped over. A failed Read means the
            ' stream has ended.
            If reader.NodeType = Xml.XmlNodeType.Element Then

                v_UnterElementName = reader.LocalName

                ' Only the combination list element is read. Any other child element is consumed
                ' with ReadElementString.
                If v_UnterElementName = Language.strElementNameKombinationsliste Then

                    Dim v_ModulAnzahlMehrereDaecher As Integer = Xml.XmlConvert.ToInt32(reader.GetAttribute(Language.strArrayModulanzahlMehrereDaecher))

                    ' Neue Kombinationsliste anlegen
                    m_listKombinationen = New List(Of Data)

                    ' The list is replaced before checking for content, so an empty list element
                    ' yields an empty list, and earlier contents of this instance are discarded.
                    If reader.IsEmptyElement Then
                        reader.ReadElementString()
                        Continue Do
                    End If

                    v_ZaehlerKombinationen = 0
                    v_KombiNodeName = reader.LocalName
                    reader.ReadStartElement(v_KombiNodeName)

                    Do Until reader.LocalName = v_KombiNodeName And reader.NodeType = Xml.XmlNodeType.EndElement

                        If reader.NodeType = Xml.XmlNodeType.Element Then

                            Select Case reader.LocalName

                                ' Kombinationsergebnisse einzelner Kombinationen
                                Case Language.strElementNameKombinationsergebnis

                                    ' Berechnungsergebnisse einlesen
                                    o_KombiData = New Data
                                    ' The inner loop relies on Data.ReadXml moving the reader past
                                    ' the result element it starts on.
                                    o_KombiData.ReadXml(reader)

                                    ' Kombination hinzufügen
                                    m_listKombinationen.Add(o_KombiData)
                                    v_ZaehlerKombinationen += 1

                            End Select

                        ElseIf Not reader.Read() Then
                            Exit Do
                        End If

                    Loop

                    ' Closes the combination list. The outer loop then continues with any further
                    ' child elements.
                    reader.ReadEndElement()

                Else
                    reader.ReadElementString()
                End If

            ElseIf Not reader.Read() Then
                Return
            End If

        Loop

        ' Closes the outer element whose name was stored in step 1.
        reader.ReadEndElement()

    End Sub

    'Schreiben
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

        ' 1. Kopfdaten speichern

        ' Anzahl Kombinationen
        If Not m_listKombinationen Is Nothing Then

            Dim v_AnzahlgefundeneKombinationen As Integer = 1

            ' Kombinationsdaten speichern
            writer.WriteStartElement(Language.strElementNameKombinationsliste)

            ' Attribut Kopfdaten
            writer.WriteAttributeString(Language.strArrayModulanzahlMehrereDaecher, m_listKombinationen.Count.ToString)


            ' Each entry is wrapped in its own result element, matching the element name ReadXml
            ' selects on. When the list is Nothing, nothing at all is written.
            For Each o_KombiData In m_listKombinationen

                writer.WriteStartElement(Language.strElementNameKombinationsergebnis)

                ' Berechnungsergebnisse speichern
                o_KombiData.WriteXml(writer)

                writer.WriteEndElement()

            Next

            writer.WriteEndElement()

        End If

    End Sub

#End Region


#Region "Konstruktor"

    Public Sub New()
        m_listKombinationen = Nothing
    End Sub

#End Region


#Region "Funktionen/Methoden"

    ''' <summary>
    ''' Leert die Liste der Kombinationen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()

        If Not m_listKombinationen Is Nothing Then m_listKombinationen.Clear()

        ' List.Clear runs first, so a list handed out earlier by getKombinationen is emptied too.
        ' Afterwards isNullOrEmpty returns True and the next getKombinationen allocates a new
        ' list.
        m_listKombinationen = Nothing

    End Sub

    ''' <summary>
    ''' Prüft, ob diese Klasse nothing oder null ist
    ''' </summary>
    ''' <param name="p_KombiListe"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function isNullOrEmpty(ByVal p_KombiListe As DataList) As Boolean

        If p_KombiListe Is Nothing Then Return True

        If p_KombiListe.m_listKombinationen Is Nothing Then Return True

        ' A Nothing list and an empty list are treated alike.
        If p_KombiListe.m_listKombinationen.Count <= 0 Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Fügt p_neueKombination in die Liste ein, falls die Phasenschieflast geringer, als die 
    ''' maximale WR Schieflast ist oder die Phasenschieflast soll ignoriert werden.
    ''' 
    ''' 
    ''' </summary>
    ''' <param name="p_neueKombination"></param>
    ''' <param name="p_Modulanzahl">Anzahl der Module, die in der Kombination enthalten sind</param>
    ''' <param name="p_ACPhasenSchieflastIgnorieren">Flag, ob die Phasenschieflast der WR ignoriert werden soll</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Nur WR-Kombinationen, mit einer max. Phasenschieflast dieser Grenze werden hinzugefügt</param>
    ''' <remarks></remarks>
    Public Function addKombination(ByVal p_neueKombination As Data,
                                   ByVal p_Modulanzahl As Int32,
                                   ByVal p_ACPhasenSchieflastIgnorieren As Boolean,
                                   ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                   ByVal p_CheckSchonVorhanden As Boolean,
                                   ByVal p_AuslegungCancel As AuslegungCancel) As Boolean

        ' Nothing is rejected before the list is created. Any later rejection still leaves an
        ' empty list instead of Nothing.
        If p_neueKombination Is Nothing Then Return False

        ' Neue Kombinationsliste anlegen
        If m_listKombinationen Is Nothing Then m_listKombinationen = New List(Of Data)

        ' Phasenschieflast ist zu groß und wird ignoriert
        If p_ACPhasenSchieflastIgnorieren = False AndAlso p_neueKombination.PhasenschieflastEingehalten(p_MaximaleSchwelleACSchieflast_kVA * 1000) = False Then Return False

        '  Prüfen ob Kombination schon vorhanden
        If Not p_CheckSchonVorhanden OrElse Not m_listKombinationen.Contains(p_neueKombination) Then
            ' Kombination der Liste hinzufügen
            m_listKombinationen.Add(p_neueKombination)
        Else
            ' This is reached only when p_CheckSchonVorhanden is True and List.Contains finds the
            ' entry, which uses the default equality comparer of Data.
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Guckt, ob die WR-Kombination der Module passt und die P-Schieflast kleiner als p_maxAC_Schieflast_VA ist
    ''' Wenn ja, werden die Kombinationen in die Liste eingetragen.
    ''' </summary>
    ''' <param name="p_arrNeueKombination">Kombination</param>
    ''' <param name="p_Modulanzahl">Anzahl der Module, die in der Kombination enthalten sind</param>
    ''' <param name="p_ACPhasenSchieflastIgnorieren">Flag, ob die Phasenschieflast der WR ignoriert werden soll</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Nur WR-Kombinationen, mit einer max. Phasenschieflast dieser Grenze werden hinzugefügt</param>
    ''' <remarks></remarks>
    Public Function addKombination(ByVal p_arrNeueKombination() As Data,
                                   ByVal p_Modulanzahl As Int32,
                                   ByVal p_ACPhasenSchieflastIgnorieren As Boolean,
                                   ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                   ByVal p_CheckSchonVorhanden As Boolean) As Integer

        ' 10 - Anzahl der KombinationsErgebnisse
        Dim v_AnzahlgefundeneKombinationen As Integer

        ' Nothing entries are skipped. The return value counts only entries that were actually
        ' appended.
        If p_arrNeueKombination Is Nothing Then Return 0

        ' 20 - Array von einzelnen Kombinationen steht an
        For Each i_Kombination In p_arrNeueKombination

            ' Leere Einträge überspringen
            If i_Kombination Is Nothing Then Continue For

            ' 40 - Kombination zur Liste hinzufügen
            If addKombination(i_Kombination,
                                p_Modulanzahl,
                                p_ACPhasenSchieflastIgnorieren,
                                p_MaximaleSchwelleACSchieflast_kVA,
                                p_CheckSchonVorhanden,
                                Nothing) = False Then Continue For

            v_AnzahlgefundeneKombinationen += 1

        Next

        ' Gefundene Kombinationen zurück geben
        Return v_AnzahlgefundeneKombinationen

    End Function

    ''' <summary>
    ''' Löscht eine bestehende Kombination und fügt eine neue Kombination am gleichen 
    ''' Index ein.
    ''' </summary>
    ''' <param name="p_alteKombination">zu ersetzende Kombination</param>
    ''' <param name="p_NeueKombination">neue Kombination</param>
    ''' <remarks></remarks>
    Public Sub toogleKombination(ByVal p_alteKombination As Data, ByVal p_NeueKombination As Data)

        If m_listKombinationen Is Nothing Then Return

        If m_listKombinationen.Count <= 0 Then Return

        For i_index = 0 To m_listKombinationen.Count - 1

            ' Only the first match is replaced. p_NeueKombination is stored as given, even when it
            ' is Nothing.
            If Data.Equals(m_listKombinationen(i_index), p_alteKombination) Then

                m_listKombinationen(i_index) = p_NeueKombination

                Return

            End If

        Next

    End Sub

    ''' <summary>
    ''' Fügt eine Kombination in die Liste ein.
    ''' Die Phasenschieflast wird dabei ignoriert.
    ''' </summary>
    ''' <param name="p_NeueKombination"></param>
    ''' <returns>Anzahl der hinzugefügten Kombinationen</returns>
    ''' <remarks></remarks>
    Public Function addKombination(ByVal p_NeueKombination As Data) As Integer

        ' This overload ignores phase imbalance, so the threshold of 0 has no effect. The
        ' duplicate check is on, and the result is 0 or 1.
        If p_NeueKombination Is Nothing Then Return 0

        Dim i_Anzahl As Integer = 0

        ' Kombination der Liste hinzufügen
        If addKombination(p_NeueKombination,
                          p_NeueKombination.getAnzahlPVModule(False),
                          True,
                          0,
                          True,
                          Nothing) = False Then Return i_Anzahl

        i_Anzahl += 1

        Return i_Anzahl

    End Function
    ''' <summary>
    ''' Fügt eine Kombination in die Liste ein.
    ''' Die Phasenschieflast wird dabei ignoriert.
    ''' OPTIONAL kann auf bereits vorhandene Kombinationen geprüft werden. 
    ''' </summary>
    ''' <param name="p_NeueKombination"></param>
    ''' <returns>Anzahl der hinzugefügten Kombinationen</returns>
    ''' <remarks></remarks>
    Public Function addKombination(ByVal p_NeueKombination As Data, ByVal p_CheckSchonVorhanden As Boolean) As Integer

        ' This overload also ignores phase imbalance. The result is 0 or 1.
        If p_NeueKombination Is Nothing Then Return 0

        Dim i_Anzahl As Integer = 0

        ' Kombination der Liste hinzufügen
        If addKombination(p_NeueKombination,
                          p_NeueKombination.getAnzahlPVModule(False),
                          True,
                          0,
                          p_CheckSchonVorhanden,
                          Nothing) = False Then Return i_Anzahl

        i_Anzahl += 1

        Return i_Anzahl

    End Function

    Public Sub setVerschaltung(ByVal p_neueVerschaltung As Verschaltung,
                               ByVal p_Kombinationsnummer As Integer,
                               ByVal p_Verschaltungsnummer As Integer)


        If m_listKombinationen Is Nothing Then Exit Sub

        ' p_Kombinationsnummer must not be negative. Indices at or beyond Count are ignored
        ' without notice.
        If m_listKombinationen.Count > p_Kombinationsnummer Then

            ' richtige Kombination gefunden
            m_listKombinationen(p_Kombinationsnummer).setVerschaltung(p_Verschaltungsnummer, p_neueVerschaltung)

        End If

    End Sub

    ''' <summary>
    ''' Gibt die Kombinationen als Liste zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getKombinationen() As List(Of Data)
        ' The live list is returned, so changes made by callers act on this object. The lazy
        ' allocation also means any call here turns a Nothing list into an empty one.
        If m_listKombinationen Is Nothing Then m_listKombinationen = New List(Of Data)
        Return m_listKombinationen
    End Function

    ''' <summary>
    ''' Gibt die Kombination am angegebenen Index zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getKombination(ByVal p_index As Integer) As Data
        ' An index at or beyond Count, or a Nothing list, returns Nothing. The index must not be
        ' negative.
        If Not m_listKombinationen Is Nothing AndAlso m_listKombinationen.Count > p_index Then Return m_listKombinationen(p_index)
        Return Nothing
    End Function

    Public Function IstKombinationEnthalten(ByVal p_Kombination As Data) As Boolean

        If p_Kombination Is Nothing Then Return False
        ' getKombinationen allocates an empty list here if none exists yet.
        If getKombinationen.Count = 0 Then Return False

        For Each i_Kombination In getKombinationen()
            If Data.Equals(i_Kombination, p_Kombination) Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Keeps the first of each set of entries equal by Data.Equals, in their original order, and
    ''' drops Nothing entries. Each entry is compared against all kept ones.
    ''' </summary>
    Public Sub entpferneDoppeltekombintaionen()

        If m_listKombinationen Is Nothing Then Return

        If m_listKombinationen.Count = 0 Then Return

        Dim m_lsitoKombinationen As List(Of Data) = Nothing

        For Each i_Kombination In m_listKombinationen

            If i_Kombination Is Nothing Then Continue For

            If m_lsitoKombinationen Is Nothing Then

                m_lsitoKombinationen = New List(Of Data)

                ' die erste Kombination hinzufügen
                m_lsitoKombinationen.Add(i_Kombination)

            Else

                Dim v_IstKombinationEnthalten As Boolean = False

                For Each k_kombination In m_lsitoKombinationen
                    If Data.Equals(k_kombination, i_Kombination) Then

                        v_IstKombinationEnthalten = True
                        Exit For
                    End If
                Next

                If v_IstKombinationEnthalten = False Then
                    m_lsitoKombinationen.Add(i_Kombination)
                End If
            End If
        Next

        ' A new list replaces the old one, so lists obtained earlier through getKombinationen keep
        ' their duplicates.
        m_listKombinationen = New List(Of Data)

        For Each i_Kombination In m_lsitoKombinationen
            m_listKombinationen.Add(i_Kombination)
        Next


    End Sub


    ''' <summary>
    ''' Each entry is duplicated with Data.Copy. The duplicate check is off, so order and repeated
    ''' entries are kept exactly.
    ''' </summary>
    Public Function Copy() As DataList

        Dim neueKombiListe = New DataList()

        For Each i_Kombination In getKombinationen()

            neueKombiListe.addKombination(i_Kombination.Copy(), False)

        Next

        Return neueKombiListe

    End Function

    ''' <summary>
    ''' Compares in order, element by element. Because getKombinationen allocates, a Nothing list
    ''' and an empty list count as equal, and both arguments end up with a list afterwards.
    ''' </summary>
    Public Shared Shadows Function Equals(ByVal p_objA As DataList, ByVal p_objB As DataList) As Boolean


        ' Nothing-Wert auf beiden Seiten
        If p_objA Is Nothing And p_objB Is Nothing Then Return True
        ' Nothing-Wert auf einer Seite
        If (p_objA Is Nothing And Not p_objB Is Nothing) OrElse Not p_objA Is Nothing And p_objB Is Nothing Then Return False


        ' Prüfen ob __Kombinationen__ gleich ist.
        If p_objA.getKombinationen.Count = p_objB.getKombinationen.Count Then

            ' Kombination durchgehen
            For i_index = 0 To p_objA.getKombinationen.Count - 1
                If Not Data.Equals(p_objA.getKombinationen(i_index), p_objB.getKombinationen(i_index)) Then Return False
            Next

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Same order-sensitive, element-wise comparison with Data.Equals as Equals.
    ''' </summary>
    Public Shared Function EqualsOhneVerkabelung(ByVal p_objA As DataList, ByVal p_objB As DataList) As Boolean


        ' Nothing-Wert auf beiden Seiten
        If p_objA Is Nothing And p_objB Is Nothing Then Return True
        ' Nothing-Wert auf einer Seite
        If Not p_objA Is Nothing And p_objB Is Nothing Then Return False
        If p_objA Is Nothing And Not p_objB Is Nothing Then Return False


        ' Prüfen ob __Kombinationen__ gleich ist.
        If p_objA.getKombinationen.Count = p_objB.getKombinationen.Count Then

            ' Kombination durchgehen
            For i_index = 0 To p_objA.getKombinationen.Count - 1
                If Not Data.Equals(p_objA.getKombinationen(i_index), p_objB.getKombinationen(i_index)) Then Return False
            Next

            Return True
        End If

        Return False

    End Function




    Public Sub removeAt(ByVal p_index As Int32)

        ' A Nothing list is ignored. An index out of range raises the exception from
        ' List.RemoveAt.
        If Me.m_listKombinationen Is Nothing Then Exit Sub

        Me.m_listKombinationen.RemoveAt(p_index)

    End Sub

#End Region

End Class
End Namespace
