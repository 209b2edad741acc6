' Holds the outcome of one combination: a list of wirings, a public integer list, performance and
' cost figures, an optional PV storage unit, and the energy figures with and without that storage.
' The class round-trips itself through IXmlSerializable. WriteXml emits child elements in a fixed
' order under names from the resource file. ReadXml matches children by name, so their order does
' not matter, and hands the wirings element to ReadVerschaltungen. The storage unit is saved with
' its assembly-qualified type name so ReadXml can create the same concrete class by reflection.
' Both constructors call ResetData first and then set their own starting values.
Imports Galnelio.Helper
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Galnelio.DateiUndPfad

Imports Galnelio.Berechnung.Auslegung.Kombination

Namespace Kombination

    ''' <summary>
    ''' Die Klasse enthält alle Informationen einer Kombination.
    ''' </summary>
    Partial Public Class Data
        Implements IXmlSerializable
        Implements Galnelio.Interface.Strangverschaltung.Kombination.IData
#Region "Member"
        ''' <summary>
        ''' Stays Nothing until ReadVerschaltungen or the copy constructor fills it. When read from
        ''' XML, it keeps only the wirings that have a Wechselrichter.
        ''' </summary>
        Private m_listVerschaltungen As List(Of Verschaltung)
        ''' <summary>
        ''' Written as an integer array only when not Nothing, and replaced as a whole list on
        ''' reading. The copy constructor shares this list by reference instead of cloning it.
        ''' </summary>
        Public m_listVerschaltungenWieOft As List(Of Integer)

        Private m_Information As String
        Private m_Leistungsverhaeltnis_prozent As Double
        Private m_GesamtPVLeistung_W As Double
        Private m_AnzahlModule As Integer
        Private m_AnzahlWechselrichterTypen As Integer
        Private m_AnzahlModulverteiler As Integer
        Private m_Phasenschieflast_W As Double
        Private m_GesamtErtrag_kWh As Double
        Private m_StromGestehungskosten As Double
        Private m_ManuellBearbeitet As Boolean

        ''' <summary>
        ''' Any IPvSpeicher implementation can be held here, because its concrete type name is
        ''' written beside its data. The setter of PVSpeicher also pushes it on to the wirings.
        ''' </summary>
        Private m_PVSpeicher As Galnelio.Interface.Elektrik.IPvSpeicher
        Private m_EigenverbrauchsQuote_Absolut As Double
        Private m_AutakieGrad_Absolut As Double
        Private m_DirektVerbrauch_kWh As Double
        Private m_BezogenNetz_kWh As Double
        Private m_EingespeistNetz_kWh As Double
        Private m_GesamtZyklen As Integer
        Private m_TeilZyklen As Double

        ''' <summary>
        ''' Energy figures for the same system without storage, written and read alongside the
        ''' figures with storage.
        ''' </summary>
        Private m_DirektVerbrauchOhnePVSpeicher_kWh As Double
        Private m_BezogenNetzOhnePVSpeicher_kWh As Double
        Private m_EingespeisstNetzOhnePVSpeicher_kWh As Double
        Private m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut As Double
        Private m_AutakieGradOhnePVSpeicher_Absolut As Double
        Private m_SpeicherVerluste_kWh As Double
        Private m_ModulVariationDurchgefuert As Boolean

        ''' <summary>
        ''' WriteXml never writes these four, so after a read they keep their constructor values.
        ''' Only the copy constructor carries them over.
        ''' </summary>
        Private m_Generatorflache As Double
        Private m_GesamtACNennLeistung_W As Double
        Private m_GesamtACMaxLeistung_W As Double
        Private m_LeistungsverhaeltnisDynamisch_prozent As Double
#End Region

#Region "XML"
        ''' <summary>
        ''' Schreibt ein Objekt der Klasse Data in eine XML-Datei
        ''' </summary>
        ''' <param name="writer">Der Schreiber, mit dessen Hilfe die Daten geschrieben werden.</param>
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml

            ' Writes only the content. The enclosing element is opened and closed by the caller,
            ' which matches ReadXml consuming that wrapper itself.
            With writer
                ' A Nothing list writes no element, so the list stays Nothing on reading. An empty
                ' list writes a self-closing element with Anzahl="0"; ReadVerschaltungen leaves
                ' the list untouched for that case, so an empty list also comes back as Nothing.
                If Not Me.m_listVerschaltungen Is Nothing Then
                    Call .WriteStartElement(My.Resources.CXMLKombination_Verschaltungen)
                    ' The count is informational only: ReadVerschaltungen reads elements until the
                    ' end tag rather than counting to this number.
                    Call .WriteAttributeString(My.Resources.CXMLAttribut_Anzahl, Me.m_listVerschaltungen.Count.ToString)
                    For Each oVerschaltung As Verschaltung In Me.m_listVerschaltungen
                        ' Verschaltung.WriteXml writes only its content, so each wiring gets its
                        ' own wrapper element here. This is the element name ReadVerschaltungen
                        ' looks for.
                        Call .WriteStartElement(My.Resources.CXMLKombination_Verschaltung)
                        Call oVerschaltung.WriteXml(writer)
                        Call .WriteEndElement()
                    Next
                    Call .WriteEndElement()
                End If

                If Not Me.m_listVerschaltungenWieOft Is Nothing Then
                    ' Converts to an array for the helper. The matching ReadIntegerArray in
                    ' ReadXml must consume the whole element it writes.
                    Call Galnelio.Helper.XML.WriteIntegerArray(writer, My.Resources.CXMLKombination_VerschaltungWieOft, Me.m_listVerschaltungenWieOft.ToArray)
                End If

                ' When m_Information is Nothing, XmlWriter writes an empty element.
                ' ReadElementString then returns an empty string, so Nothing comes back as "".
                Call .WriteElementString(My.Resources.CXMLKombination_Information, Me.m_Information)

                ' ReadXml parses these values with XmlConvert, so Double2String, Integer2String
                ' and Boolean2String must produce invariant XML text. For example, "12.5" parses,
                ' while a culture-formatted "12,5" throws a FormatException.
                Call .WriteElementString(My.Resources.CXMLKombination_Leistungsverhaeltnis_Prozent, Double2String(Me.m_Leistungsverhaeltnis_prozent))
                Call .WriteElementString(My.Resources.CXMLKombination_GesamtPVLeistung_W, Double2String(Me.m_GesamtPVLeistung_W))
                Call .WriteElementString(My.Resources.CXMLKombination_AnzahlModule, Integer2String(Me.m_AnzahlModule))
                Call .WriteElementString(My.Resources.CXMLKombination_AnzahlWechselrichterTypen, Integer2String(Me.m_AnzahlWechselrichterTypen))
                Call .WriteElementString(My.Resources.CXMLKombination_AnzahllModulverteiler, Integer2String(Me.m_AnzahlModulverteiler))
                Call .WriteElementString(My.Resources.CXMLKombination_Phaseanschiefstlast_W, Double2String(Me.m_Phasenschieflast_W))
                Call .WriteElementString(My.Resources.CXMLKombination_GesamtErtrag_kWh, Double2String(Me.m_GesamtErtrag_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_Stromgestehungskosten, Double2String(Me.m_StromGestehungskosten))
                Call .WriteElementString(My.Resources.CXMLKombination_ManuellBearbeitet, Boolean2String(Me.m_ManuellBearbeitet))

                If Not Me.m_PVSpeicher Is Nothing Then
                    Call .WriteStartElement(My.Resources.CXMLKombination_PVSpeicher)
                    ' Storing the assembly-qualified name lets Type.GetType in ReadXml resolve the
                    ' class even when it lives in another assembly.
                    Call .WriteAttributeString(My.Resources.CXMLAttribut_Typ, Me.m_PVSpeicher.GetType.AssemblyQualifiedName)
                    'Den PVSpeicher seriell sichern
                    Call Me.m_PVSpeicher.WriteXml(writer)
                    Call .WriteEndElement()
                End If

                ' The storage figures are written even when no storage unit is set, so their
                ' values round-trip either way.
                Call .WriteElementString(My.Resources.CXMLKombination_EingespeistNetz_kW, Double2String(Me.m_EingespeistNetz_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_BezogenNetz_kWh, Double2String(Me.m_BezogenNetz_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_DirektverbrauchkWh, Double2String(Me.m_DirektVerbrauch_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_AutarkieGradAbsolut, Double2String(Me.m_AutakieGrad_Absolut))
                Call .WriteElementString(My.Resources.CXMLKombination_EigenverbrauchsquoteAbsolut, Double2String(Me.m_EigenverbrauchsQuote_Absolut))
                Call .WriteElementString(My.Resources.CXMLKombination_EingespeistNetzOhneSpeicherkWh, Double2String(Me.m_EingespeisstNetzOhnePVSpeicher_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_BezogenNetzOhneSpeicherkWh, Double2String(Me.m_BezogenNetzOhnePVSpeicher_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_DirektverbrauchOhneSpeicherkWh, Double2String(Me.m_DirektVerbrauchOhnePVSpeicher_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_TeilZyklen, Double2String(Me.m_TeilZyklen))
                Call .WriteElementString(My.Resources.CXMLKombination_GesamtZyklen, Integer2String(Me.m_GesamtZyklen))
                Call .WriteElementString(My.Resources.CXMLKombination_AutarkieGradOhneSpeicherAbsolut, Double2String(Me.m_AutakieGradOhnePVSpeicher_Absolut))
                Call .WriteElementString(My.Resources.CXMLKombination_EigenverbrauchsquoteOhneSpeicherAbsolut, Double2String(Me.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut))
                Call .WriteElementString(My.Resources.CXMLKombination_SpeicherVerlustekWh, Double2String(Me.m_SpeicherVerluste_kWh))
                Call .WriteElementString(My.Resources.CXMLKombination_ModuleVariationDurchgeführt, Boolean2String(Me.m_ModulVariationDurchgefuert))
            End With

        End Sub

        ''' <summary>
        ''' Liest ein Objekt der Klasse Data aus dem XML Stream, so wie WriteXml es geschrieben hat.
        ''' </summary>
        ''' <param name="reader">Der Leser, der auf dem Element der Kombination steht.</param>
        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            ' Leaves all fields untouched for an empty element; the Read only moves the reader
            ' past it.
            Dim sElementName As String

            If reader.IsEmptyElement Then
                Call reader.Read()
                Exit Sub
            End If

            ' Remembered so the loop can recognise the wrapper's own end tag and stop there.
            sElementName = reader.LocalName
            Call reader.ReadStartElement()

            Do Until reader.NodeType = XmlNodeType.EndElement AndAlso reader.LocalName = sElementName
                ' Whitespace, comments and text between children are stepped over. If the stream
                ' ends, the method returns without consuming an end tag.
                If reader.NodeType <> XmlNodeType.Element Then
                    If reader.Read() = False Then Exit Sub
                    Continue Do
                End If

                ' Every branch must move the reader past the element it matched. Otherwise the
                ' loop would see the same element again.
                Select Case reader.LocalName
                    Case My.Resources.CXMLKombination_Verschaltungen
                        Call Me.ReadVerschaltungen(reader)
                    Case My.Resources.CXMLKombination_VerschaltungWieOft
                        ' Replaces any earlier list instead of appending to it.
                        Me.m_listVerschaltungenWieOft = New List(Of Integer)(Galnelio.Helper.XML.ReadIntegerArray(reader))
                    Case My.Resources.CXMLKombination_PVSpeicher
                        ' The attribute written by WriteXml names the concrete storage class. The
                        ' class needs a public parameterless constructor for
                        ' Activator.CreateInstance, and its ReadXml must consume the element
                        ' through its end tag.
                        Dim l_Typ As Type = Type.GetType(reader.GetAttribute(My.Resources.CXMLAttribut_Typ))
                        If l_Typ IsNot Nothing Then
                            Me.m_PVSpeicher = CType(Activator.CreateInstance(l_Typ), Galnelio.Interface.Elektrik.IPvSpeicher)
                            Call Me.m_PVSpeicher.ReadXml(reader)
                        Else
                            ' If the type cannot be resolved, the whole storage element is skipped
                            ' and any storage already set stays in place.
                            Call reader.Skip()
                        End If
                    Case My.Resources.CXMLKombination_Information
                        Me.m_Information = reader.ReadElementString()
                    Case My.Resources.CXMLKombination_Leistungsverhaeltnis_Prozent
                        ' XmlConvert parses invariant text only. For example, "87.5" becomes 87.5,
                        ' while a malformed value throws and aborts the whole read.
                        Me.m_Leistungsverhaeltnis_prozent = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_GesamtPVLeistung_W
                        Me.m_GesamtPVLeistung_W = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_AnzahlModule
                        Me.m_AnzahlModule = XmlConvert.ToInt32(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_AnzahlWechselrichterTypen
                        Me.m_AnzahlWechselrichterTypen = XmlConvert.ToInt32(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_AnzahllModulverteiler
                        Me.m_AnzahlModulverteiler = XmlConvert.ToInt32(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_Phaseanschiefstlast_W
                        Me.m_Phasenschieflast_W = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_GesamtErtrag_kWh
                        Me.m_GesamtErtrag_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_Stromgestehungskosten
                        Me.m_StromGestehungskosten = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_ManuellBearbeitet
                        ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0".
                        Me.m_ManuellBearbeitet = XmlConvert.ToBoolean(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_EingespeistNetz_kW
                        Me.m_EingespeistNetz_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_BezogenNetz_kWh
                        Me.m_BezogenNetz_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_DirektverbrauchkWh
                        Me.m_DirektVerbrauch_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_AutarkieGradAbsolut
                        Me.m_AutakieGrad_Absolut = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_EigenverbrauchsquoteAbsolut
                        Me.m_EigenverbrauchsQuote_Absolut = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_EingespeistNetzOhneSpeicherkWh
                        Me.m_EingespeisstNetzOhnePVSpeicher_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_BezogenNetzOhneSpeicherkWh
                        Me.m_BezogenNetzOhnePVSpeicher_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_DirektverbrauchOhneSpeicherkWh
                        Me.m_DirektVerbrauchOhnePVSpeicher_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_TeilZyklen
                        Me.m_TeilZyklen = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_GesamtZyklen
                        Me.m_GesamtZyklen = XmlConvert.ToInt32(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_AutarkieGradOhneSpeicherAbsolut
                        Me.m_AutakieGradOhnePVSpeicher_Absolut = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_EigenverbrauchsquoteOhneSpeicherAbsolut
                        Me.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_SpeicherVerlustekWh
                        Me.m_SpeicherVerluste_kWh = XmlConvert.ToDouble(reader.ReadElementString())
                    Case My.Resources.CXMLKombination_ModuleVariationDurchgeführt
                        Me.m_ModulVariationDurchgefuert = XmlConvert.ToBoolean(reader.ReadElementString())
                    ' Elements this class does not know, including Generatorflache-type values it
                    ' never writes, are skipped with their whole subtree, so extra content does
                    ' not break reading.
                    Case Else
                        Call reader.Skip()
                End Select
            Loop

            ' Consumes the wrapper's end tag so the caller's reader sits on the next sibling.
            Call reader.ReadEndElement()
        End Sub


        ''' <summary>
        ''' Liest alle zur Klasse gehörenden Verschaltungen ein.
        ''' </summary>
        Private Sub ReadVerschaltungen(ByRef reader As System.Xml.XmlReader)

            Dim CountVerschaltungen As Integer
            Dim oVerschaltung As Verschaltung = Nothing
            Dim sElementName As String

            ' The attribute must be read here, because the Read and ReadStartElement below move
            ' the reader off the element.
            Dim AnzahlVerschaltungen As Integer = CInt(reader.GetAttribute(My.Resources.CXMLAttribut_Anzahl))

            ' A self-closing element leaves m_listVerschaltungen unchanged. This is how a written
            ' empty list reads back as Nothing.
            If reader.IsEmptyElement = True Then
                Call reader.Read()
                Exit Sub
            End If

            ' A new list discards any wirings held before, so reading replaces rather than merges.
            Me.m_listVerschaltungen = New List(Of Verschaltung)
            CountVerschaltungen = 0
            sElementName = reader.Name
            Call reader.ReadStartElement(sElementName)

            ' Uses the qualified Name, unlike ReadXml's LocalName. This only matters if the
            ' document uses prefixes.
            Do Until reader.Name = sElementName And reader.NodeType = XmlNodeType.EndElement
                If reader.NodeType = XmlNodeType.Element Then
                    If reader.Name = My.Resources.CXMLKombination_Verschaltung Then
                        oVerschaltung = New Verschaltung
                        ' Verschaltung.ReadXml must consume its element completely so the loop
                        ' advances.
                        Call oVerschaltung.ReadXml(reader)

                        ' Wirings without a Wechselrichter are dropped. For example, Anzahl="3"
                        ' with one such entry leaves two items and CountVerschaltungen at 2.
                        If Not oVerschaltung Is Nothing AndAlso Not oVerschaltung.Wechselrichter Is Nothing Then
                            Me.m_listVerschaltungen.Add(oVerschaltung)
                            CountVerschaltungen += 1
                        End If
                    End If
                ElseIf reader.Read() = False Then
                    Exit Do
                End If
            Loop

            ' Consumes the wirings end tag so ReadXml continues with the next sibling.
            Call reader.ReadEndElement()
        End Sub


#End Region

#Region "Construktor"

        ''' <summary>
        ''' ResetData runs first, and the assignments after it override whatever it set for these
        ''' fields. Most figures start at -1; Leistungsverhaeltnis starts at 0.
        ''' </summary>
        Public Sub New()

            Me.ResetData()

            Me.m_listVerschaltungen = Nothing
            Me.m_listVerschaltungenWieOft = Nothing
            Me.m_Leistungsverhaeltnis_prozent = 0
            Me.m_GesamtPVLeistung_W = -1
            Me.m_AnzahlModule = -1
            Me.m_AnzahlWechselrichterTypen = -1
            Me.m_AnzahlModulverteiler = -1
            Me.m_Phasenschieflast_W = -1
            Me.m_GesamtErtrag_kWh = -1
            Me.m_StromGestehungskosten = -1
            Me.m_Generatorflache = -1
            Me.m_LeistungsverhaeltnisDynamisch_prozent = -1
        End Sub

        ''' <summary>
        ''' Copies only the fields listed below. Cost, storage, energy, cycle and ManuellBearbeitet
        ''' values keep the reset and default values, so StromGestehungskosten is -1 in the copy.
        ''' Passing Nothing throws at the first copy.
        ''' </summary>
        Public Sub New(p_Data As Data)
            Me.ResetData()

            Me.m_listVerschaltungen = Nothing
            Me.m_listVerschaltungenWieOft = Nothing
            Me.m_Leistungsverhaeltnis_prozent = 0
            Me.m_GesamtPVLeistung_W = -1
            Me.m_AnzahlModule = -1
            Me.m_AnzahlWechselrichterTypen = -1
            Me.m_AnzahlModulverteiler = -1
            Me.m_Phasenschieflast_W = -1
            Me.m_GesamtErtrag_kWh = -1
            Me.m_StromGestehungskosten = -1
            Me.m_Generatorflache = -1
            Me.m_LeistungsverhaeltnisDynamisch_prozent = -1

            ' These assignments overwrite the defaults just set. Both lists are shared by
            ' reference, so adding to one object's list changes the other's too.
            Me.m_AnzahlModule = p_Data.m_AnzahlModule
            Me.m_AnzahlModulverteiler = p_Data.m_AnzahlModulverteiler
            Me.m_AnzahlWechselrichterTypen = p_Data.m_AnzahlWechselrichterTypen
            Me.m_Generatorflache = p_Data.m_Generatorflache
            Me.m_GesamtACMaxLeistung_W = p_Data.m_GesamtACMaxLeistung_W
            Me.m_GesamtACNennLeistung_W = p_Data.m_GesamtACNennLeistung_W
            Me.m_GesamtErtrag_kWh = p_Data.m_GesamtErtrag_kWh
            Me.m_GesamtPVLeistung_W = p_Data.m_GesamtPVLeistung_W
            Me.m_Information = p_Data.m_Information
            Me.m_Leistungsverhaeltnis_prozent = p_Data.m_Leistungsverhaeltnis_prozent
            Me.m_listVerschaltungen = p_Data.m_listVerschaltungen
            Me.m_listVerschaltungenWieOft = p_Data.m_listVerschaltungenWieOft
            Me.m_Phasenschieflast_W = p_Data.m_Phasenschieflast_W
            Me.m_ModulVariationDurchgefuert = p_Data.m_ModulVariationDurchgefuert
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Gibt die gesamte forecastete Jahresleistung für diese konstruierte PV-Anlage zurück in kWh
        ''' </summary>
        Public Property GesamtErtrag_kWh As Double
            Get
                ' Returns -1 after construction until a value is set or read from XML.
                Return Me.m_GesamtErtrag_kWh
            End Get
            Set(value As Double)
                Me.m_GesamtErtrag_kWh = value
            End Set
        End Property
        ''' <summary>
        ''' Gibt den Stromgestehungskosten zurück.
        ''' </summary>
        Public Property StromGestehungskosten As Double
            Get
                ' Returns -1 after construction and in any copy, because the copy constructor does
                ' not carry it over.
                Return Me.m_StromGestehungskosten
            End Get
            Set(value As Double)
                Me.m_StromGestehungskosten = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt einen Zeiger auf die Liste mit allen Verschaltungen zurück.
        ''' </summary>
        Public ReadOnly Property Verschaltungen() As List(Of Galnelio.Interface.Strangverschaltung.IVerschaltung) Implements Galnelio.Interface.Strangverschaltung.Kombination.IData.Verschaltungen
            Get
                ' Builds a new list on each call, so adding or removing items does not change the
                ' internal list, though the items are the same objects. When no wirings have been
                ' read or copied, For Each over Nothing throws a NullReferenceException.
                Verschaltungen = New List(Of Galnelio.Interface.Strangverschaltung.IVerschaltung)

                For Each oVerschaltung As Verschaltung In Me.m_listVerschaltungen
                    Verschaltungen.Add(oVerschaltung)
                Next
                Return Verschaltungen
            End Get
        End Property

        ''' <summary>
        ''' Die Anzahl der Stränge, die diese Kombination hat.
        ''' </summary>
        Public ReadOnly Property AnzahlStraenge As Integer Implements Galnelio.Interface.Strangverschaltung.Kombination.IData.AnzahlStraenge
            Get
                ' Delegates the count to getAnzahlStraenge.
                Return Me.getAnzahlStraenge()
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob die Kombination vom Benutzer manuell bearbeitet wurde.
        ''' </summary>
        Public Property ManuellBearbeitet As Boolean
            Get
                ' Persisted by WriteXml, but not taken over by the copy constructor, so a copy
                ' starts at False.
                Return Me.m_ManuellBearbeitet
            End Get
            Set(value As Boolean)
                Me.m_ManuellBearbeitet = value
            End Set
        End Property

        'Eigenverbrauch
        ''' <summary>
        ''' Gibt den PV-Speicher zurück, maßgeblich für den Autarkie- und Eigenverbrauchsgrad ist.
        ''' </summary>
        Public Property PVSpeicher As Galnelio.Interface.Elektrik.IPvSpeicher
            Get
                ' Returns Nothing when no storage has been set or read.
                Return Me.m_PVSpeicher
            End Get
            Set(value As Galnelio.Interface.Elektrik.IPvSpeicher)
                ' Every assignment passes the unit's article number on to the wirings, including Nothing
                ' or the unit already set.
                Me.m_PVSpeicher = value
                Call Me.SetzePvSpeicherArtikelnummerInVerschaltung()
            End Set
        End Property

        Public Property EigenverbrauchsQuote_Absolut As Double
            Get
                ' Persisted with the other storage figures but not copied by the copy constructor.
                Return Me.m_EigenverbrauchsQuote_Absolut
            End Get
            Set(value As Double)
                Me.m_EigenverbrauchsQuote_Absolut = value
            End Set
        End Property
        ''' <summary>
        ''' Gibt den Autarkiegrad absolut, d.h. von 0 bis max 1, zurück.
        ''' </summary>
        Public Property AutakieGrad_Absolut As Double
            Get
                Return Me.m_AutakieGrad_Absolut
            End Get
            Set(value As Double)
                Me.m_AutakieGrad_Absolut = value
            End Set
        End Property
        ''' <summary>
        ''' Gibt zurück, wieviel der Jahresproduktion aus der Kombination direkt vom Hausverbrauch selbst verbraucht wird.
        ''' </summary>
        Public Property DirektVerbrauch_kWh As Double
            Get
                Return Me.m_DirektVerbrauch_kWh
            End Get
            Set(value As Double)
                Me.m_DirektVerbrauch_kWh = value
            End Set
        End Property

        Public Property BezogenNetz_kWh As Double
            Get
                ' Written and read even without a storage unit, like the other grid figures.
                Return Me.m_BezogenNetz_kWh
            End Get
            Set(value As Double)
                Me.m_BezogenNetz_kWh = value
            End Set
        End Property

        Public Property EingespeistNetz_kWh As Double
            Get
                Return Me.m_EingespeistNetz_kWh
            End Get
            Set(value As Double)
                Me.m_EingespeistNetz_kWh = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, wieviele Zyklen der Speicher pro Jahr macht.
        ''' </summary>
        Public Property GesamtZyklen As Integer
            Get
                ' Stored as a whole number, while the fractional part is kept separately in
                ' TeilZyklen. Both are written to XML.
                Return Me.m_GesamtZyklen
            End Get
            Set(value As Integer)
                Me.m_GesamtZyklen = value
            End Set
        End Property

        Public Property TeilZyklen As Double
            Get
                Return Me.m_TeilZyklen
            End Get
            Set(value As Double)
                Me.m_TeilZyklen = value
            End Set
        End Property


        Public Property DirektVerbrauchOhnePVSpeicher_kWh As Double
            Get
                ' Holds the direct use without storage. It can be compared with
                ' DirektVerbrauch_kWh for the same year.
                Return Me.m_DirektVerbrauchOhnePVSpeicher_kWh
            End Get
            Set(value As Double)
                Me.m_DirektVerbrauchOhnePVSpeicher_kWh = value
            End Set
        End Property

#End Region

    End Class

End Namespace
