' Verschaltung holds one PV wiring result: module, inverter, DC and AC cabling, the staged
' connection parts (Y connectors, two module distributors, optimizer, adapter, disconnector,
' reducer, string coupling line), yield figures and status flags, and here it is rebuilt from XML.
' ReadXml walks the child elements of its own element and dispatches each by name. Nested parts
' are created new and read by their own ReadXml. Module, inverter, AC cabling and cable run are
' created from their "Typ" attribute by reflection, and scalar values are parsed into fields.
' Fields with no matching element keep their current values.
Imports Galnelio.Auslegung.Verkabelung
Imports Galnelio.Auslegung.Stufe.Verdrahtungstechnik
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Reflection
Imports System.Xml.Schema


Partial Public Class Verschaltung
    Implements IXmlSerializable, [Interface].Strangverschaltung.IVerschaltung

#Region "Properties"
    'aktuelle Verschaltung 
    'Speicherung der Artikelnummer zu Einbindung in die Kalkulation
    Private m_ArtikelnummerPvSpeicher As String 'beinhaltet den Artikelnummerntext

    'Ergebniswerte
    Private m_EnergieErtrag_kWh As Double
    Private m_EnergieErtragSpezifisch_kWhProkWp As Double
    Private m_PerformanceRatio_prozent As Double
    ''' <summary>
    ''' Damped yield values are read from their own elements next to the undamped ones and are set
    ''' straight into these fields.
    ''' </summary>
    Private m_EnergieErtrag_Gedaempft_kWh As Double
    Private m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp As Double
    Private m_PerformanceRatio_Gedaempft_prozent As Double
    'Solar-Leistung bei verzweigter Struktur addierung der solare Leistung
    Private m_SolarLeistung As Double

    'Anschlussklemmen Elektrische Daten für das gesamte Anschlussfelde
    Private m_arrAnschlussklemmen As Anschlussklemme.DataList

    'Verschaltung
    'IPVModule Das Modul in der definierten Auslegung
    Private m_PVModul As [Interface].Elektrik.IPVModul
    'Wechselrichter
    Private m_Wechselrichter As [Interface].Elektrik.IWechselrichter
    'Verkabelung
    Private m_Verkabelung As Auslegung.Verkabelung.Data


    'Strangverschaltung: Stufe1
    'Y-Stecker
    Private m_YSteckerStufe1 As Stufe.YStecker
    'Y-Stecker
    Private m_YSteckerStufe2 As Stufe.YStecker

    'Modulverteiler 1 und 2 (nummeriert nach Rückwärtsadressierung der Auslegung vom MPP-Punkt)
    'Modulverteiler
    Private m_ModulverteilerStufe1 As Stufe.Modulverteiler

    'DCOptimierer
    Private m_DCOptimierer As Stufe.DCOptimierer


    ''' <summary>
    ''' Second-stage distributor, read from element "k2", while "k" fills the first stage.
    ''' </summary>
    Private m_ModulverteilerStufe2 As Stufe.Modulverteiler
    'Adapter
    Private m_AdapterStufe As Stufe.Adapter

    'DCFreischalter
    Private m_DCFreischalterStufe As Stufe.Freischalter

    'Reduzierer
    Private m_Reduzierungskasten As Stufe.Reduzierer

    ''' <summary>
    ''' Read from element "Strangkoppelleitung"; a fresh instance replaces any earlier one.
    ''' </summary>
    Private m_Strangkoppelleitung As Stufe.StrangkoppelleitungStufe

#Region "WR-Ausgang: Systemauslegung-Planung"
    ''' <summary>
    ''' Restored with CBool from element "ModulverteilerBenoetigt".
    ''' </summary>
    Private m_ModulverteilerBenoetigt As Boolean    'Auslegung der optimalen Verschaltung liefert ein Modulverteiler benötigt ja/nein
    'Verschaltungsergebnisse
    Private m_TechnischOK As Boolean
    'Strangverschaltung
    Private m_Warnung As Boolean
    'AC Verkabelung
    Private m_ACVerkabelung As [Interface].Elektrik.IStrecke
    'CosPhi-Wert
    Private m_CosPhi_Eingestellt As Double
    ''' <summary>
    ''' Kept apart from m_ACVerkabelung: this one is created as an IVerkabelungStrecke from element
    ''' "Kabelstrecke", the other as an IStrecke from "ACVerkabelung".
    ''' </summary>
    Private m_Kabelstrecke As [Interface].Elektrik.IVerkabelungStrecke
    ''' <summary>
    ''' Filled from the element "MaxModulAnzahlPvWattPeek_WproQm", whose name differs from the
    ''' field's.
    ''' </summary>
    Private m_LeistungsPeak_WproQm As Double
#End Region

    'PV Module ist Symetrisch ja/nein
    Private m_IsSymetrisch As Boolean

    'Fehlerspeicher für Auslegung genaue Berechnung, Überschreiten der Maximalen Spannung
    Private m_FehlerMppSpannungMax As Boolean
    ''' <summary>
    ''' Restored with CBool from element "FehlerMaxStrom", like m_FehlerMppSpannungMax.
    ''' </summary>
    Private m_FehlerMaxStrom As Boolean

    'Wichtige Verhältnis-Maße
    Private m_Leistungsverhaeltnis_Prozent As Double
    ''' <summary>
    ''' ReadXml never sets these ratio fields, and it skips the "Ergebnisverhaeltnisse" element, so
    ''' a read leaves them unchanged.
    ''' </summary>
    Private m_LeistungsverhaeltnisDynamisch_Prozent As Double
    Private m_GesamtPVLeistung_W As Double
#End Region


#Region "ReadXml/WriteXml"
    ''' <summary>
    ''' Returns Nothing, so the serializer gets no schema from this type.
    ''' </summary>
    Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema

        Return Nothing

    End Function

    ''' <summary>
    ''' Expects the reader on this object's start tag. On return the reader has passed the matching
    ''' end tag, unless the input ends first.
    ''' </summary>
    Sub ReadXml(ByVal reader As XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Try
            ' A self-closing element has no children. Reading it as content consumes it and leaves
            ' every field unchanged.
            If reader.IsEmptyElement Then
                reader.ReadElementContentAsString()
                Exit Sub
            End If

            ' The element's own name is kept so the loop can stop at its matching end tag,
            ' whatever the element is called by the caller.
            Dim strThisName As String = reader.Name
            reader.ReadStartElement(strThisName)

            ' Each case must consume its whole child element. Otherwise the reader would not move
            ' forward and the loop would dispatch the same node again.
            Do While (reader.Name = strThisName And reader.NodeType = XmlNodeType.EndElement) = False
                ' Only element nodes are dispatched. Whitespace, comments and other nodes are
                ' passed over with Read.
                If reader.NodeType = XmlNodeType.Element Then
                    Select Case reader.Name
#Region "Analyseergebniss der Verschaltung"
                        ' These three values go through their properties rather than their fields,
                        ' so whatever those setters do also runs during the read.
                        Case "EnergieErtrag_kWh"
                            ' XMLStringToDouble reads XmlConvert's form, and the current
                            ' culture's form of files written before.
                            Me.EnergieErtrag_kWh = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "PerformanceRatio_Prozent"
                            Me.PerformanceRatio_Prozent = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "SolarLeistung"
                            Me.SolarLeistung = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
#End Region
                        ' Each part case creates a new instance before reading, so a repeated
                        ' element replaces the earlier object instead of merging into it.
                        Case "k" 'Modulverteiler
                            m_ModulverteilerStufe1 = New Stufe.Modulverteiler
                            m_ModulverteilerStufe1.ReadXml(reader)
                        Case "k2" 'Modulverteiler
                            m_ModulverteilerStufe2 = New Stufe.Modulverteiler
                            m_ModulverteilerStufe2.ReadXml(reader)
                        Case "DCFreischalter"
                            m_DCFreischalterStufe = New Stufe.Freischalter
                            m_DCFreischalterStufe.ReadXml(reader)
                        Case "DCOptimizer"
                            m_DCOptimierer = New Stufe.DCOptimierer
                            m_DCOptimierer.ReadXml(reader)
                        ' Type.GetType resolves the "Typ" attribute. The type is created with its
                        ' parameterless constructor only if it implements IPVModul. An unknown or
                        ' unsuitable type makes Skip consume the whole element, and m_PVModul
                        ' keeps its old value. A missing attribute gives Type.GetType a Nothing
                        ' argument, which throws and ends the read.
                        Case "PVModulXK1"
                            Dim l_ModulTypName As String = reader.GetAttribute("Typ")
                            Dim l_ModulTyp As System.Type = Type.GetType(l_ModulTypName)
                            If l_ModulTyp IsNot Nothing AndAlso GetType([Interface].Elektrik.IPVModul).IsAssignableFrom(l_ModulTyp) Then
                                m_PVModul = DirectCast(l_ModulTyp.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IPVModul)
                                m_PVModul.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        Case "Reduzierer"
                            m_Reduzierungskasten = New Stufe.Reduzierer
                            m_Reduzierungskasten.ReadXml(reader)
                        Case "Verkabelung"
                            m_Verkabelung = New Auslegung.Verkabelung.Data
                            m_Verkabelung.ReadXml(reader)
                        ' Follows the same rule as PVModulXK1: create from "Typ" only if the type
                        ' implements IStrecke, otherwise skip the element.
                        Case "ACVerkabelung"
                            Dim l_StreckeName As String = reader.GetAttribute("Typ")
                            Dim l_StreckeTyp As System.Type = Type.GetType(l_StreckeName)
                            If l_StreckeTyp IsNot Nothing AndAlso GetType([Interface].Elektrik.IStrecke).IsAssignableFrom(l_StreckeTyp) Then
                                m_ACVerkabelung = DirectCast(l_StreckeTyp.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IStrecke)
                                m_ACVerkabelung.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        ' Same pattern for the inverter: the type from "Typ" must implement
                        ' IWechselrichter, or the element is skipped and m_Wechselrichter stays as
                        ' it was.
                        Case "WechselrichterAC"
                            Dim l_WechselrichterName As String = reader.GetAttribute("Typ")
                            Dim l_WechselrichterTyp As System.Type = Type.GetType(l_WechselrichterName)
                            If l_WechselrichterTyp IsNot Nothing AndAlso GetType([Interface].Elektrik.IWechselrichter).IsAssignableFrom(l_WechselrichterTyp) Then
                                m_Wechselrichter = DirectCast(l_WechselrichterTyp.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IWechselrichter)
                                m_Wechselrichter.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        Case "YSteckerStufe1"
                            m_YSteckerStufe1 = New Stufe.YStecker
                            m_YSteckerStufe1.ReadXml(reader)
                        Case "YSteckerStufe2"
                            m_YSteckerStufe2 = New Stufe.YStecker
                            m_YSteckerStufe2.ReadXml(reader)
                        Case "Adapter"
                            m_AdapterStufe = New Stufe.Adapter
                            m_AdapterStufe.ReadXml(reader)
                        Case "IdmAnschlussklemmeValue"
                            m_arrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                            m_arrAnschlussklemmen.ReadXml(reader)
                        ' Skipped whole, children included, because the ratio fields are not
                        ' restored from the file.
                        Case "Ergebnisverhaeltnisse"
                            reader.Skip()
                        Case "Strangkoppelleitung"
                            m_Strangkoppelleitung = New Stufe.StrangkoppelleitungStufe
                            m_Strangkoppelleitung.ReadXml(reader)
                        ' CBool converts the element text. Text it cannot convert throws an
                        ' exception, which ends the read as described in the Catch block.
                        Case "ModulverteilerBenoetigt"
                            m_ModulverteilerBenoetigt = CBool(reader.ReadElementContentAsString)
                        Case "TechnischOK"
                            m_TechnischOK = CBool(reader.ReadElementContentAsString)
                        Case "Warnung"
                            m_Warnung = CBool(reader.ReadElementContentAsString)
                        Case "CosPhiEingestellt"
                            m_CosPhi_Eingestellt = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "EnergieErtragSpezifisch_Gedaempft_kWhProkWp"
                            m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "EnergieErtrag_Gedaempft_kWh"
                            m_EnergieErtrag_Gedaempft_kWh = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "PerformanceRatio_Gedaempft_Prozent"
                            m_PerformanceRatio_Gedaempft_prozent = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "EnergieErtragSpezifisch_kWhProkWp"
                            m_EnergieErtragSpezifisch_kWhProkWp = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "MaxModulAnzahlPvWattPeek_WproQm"
                            m_LeistungsPeak_WproQm = Helper.XML.XMLStringToDouble(reader.ReadElementContentAsString)
                        Case "IsSymetrisch"
                            m_IsSymetrisch = CBool(reader.ReadElementContentAsString)
                        Case "FehlerMaxStrom"
                            m_FehlerMaxStrom = CBool(reader.ReadElementContentAsString)
                        ' The article number is kept as the raw element text, without any parsing.
                        Case "ArtikelnummerValue"
                            m_ArtikelnummerPvSpeicher = reader.ReadElementContentAsString
                        Case "FehlerMppSpannungMax"
                            m_FehlerMppSpannungMax = CBool(reader.ReadElementContentAsString)
                        ' Same reflection pattern, checked against IVerkabelungStrecke.
                        Case "Kabelstrecke"
                            Dim l_KabelstreckeName As String = reader.GetAttribute("Typ")
                            Dim l_KabelstreckeTyp As System.Type = Type.GetType(l_KabelstreckeName)
                            If l_KabelstreckeTyp IsNot Nothing AndAlso GetType([Interface].Elektrik.IVerkabelungStrecke).IsAssignableFrom(l_KabelstreckeTyp) Then
                                m_Kabelstrecke = DirectCast(l_KabelstreckeTyp.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IVerkabelungStrecke)
                                m_Kabelstrecke.ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        ' Unknown elements are consumed as text. An unknown element that contains
                        ' child elements makes this call throw, which ends the read.
                        Case Else
                            reader.ReadElementContentAsString()
                    End Select
                ElseIf reader.Read() = False Then
                    ' The input ended before this element's end tag. The method returns without
                    ' ReadEndElement, and the values read so far stay set.
                    Exit Sub
                End If
            Loop

            ' Consumes the end tag the loop stopped on, leaving the reader on the node after this
            ' element for the caller.
            reader.ReadEndElement()

        Catch ex As Exception
            ' Any exception ends the read here. Fields set before it keep their new values,
            ' later ones keep their old values, and the exception is passed on to the caller.
            Console.WriteLine("Kann nicht aufgerufen werden: " & ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try
    End Sub


#End Region


End Class
