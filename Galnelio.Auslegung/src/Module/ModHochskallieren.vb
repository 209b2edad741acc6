Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.UebergabeParameter
Imports Suche
Namespace [Module]
''' <summary>
''' Wirings are built, filtered and tabulated, then one, two or three wiring types are scaled up to
''' the requested module count. The long loops check AuslegungCancel and give up once it is set.
''' </summary>
Public Module ModHochskallieren


#Region "Kombinationen"

    ''' <summary>
    ''' Bekommt von &lt;see cref='Auslegung.Auslegung'&gt;Auslegung.Auslegung&lt;/see&gt; alles, was für getKombinationen benötigt wird und gibt die zurückbekommenen Informationen zurück.
    ''' </summary>
    ''' <returns>Datenliste. Diese beinhaltet die erzeugten Verschaltungen.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function getKombinationen(ByVal p_UebergabeParameter_getKombinationen As UebergabeParameter.UebergabeParameter_getKombinationen) As Kombination.DataList


        ' Every exception is written to the console and turned into Nothing. A caller therefore
        ' sees the same result for failure, cancellation and no combinations found.
        Try

            If p_UebergabeParameter_getKombinationen Is Nothing Then Return Nothing
            With p_UebergabeParameter_getKombinationen


                ' Cancelling returns Nothing from this function, never a partial result.
                If .m_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

                'Debugstrings schreiben
                If .m_schreibeDebugstringTechnischMoeglicheVerschaltungan = True Then
                    Debug.SchreibeModulInString(p_UebergabeParameter_getKombinationen.m_PVModul, p_UebergabeParameter_getKombinationen.m_DebugstringTechnischMoeglicheVerschaltungen)
                End If
                If .m_schreibeDebugstringVerschaltungenMitZubehoer = True Then
                    Debug.SchreibeModulInString(p_UebergabeParameter_getKombinationen.m_PVModul, p_UebergabeParameter_getKombinationen.m_DebugstringVerschaltungenMitZubehoer)
                End If
                If .m_schreibeDebugstringKombinatonen = True Then
                    Debug.SchreibeModulInString(p_UebergabeParameter_getKombinationen.m_PVModul, p_UebergabeParameter_getKombinationen.m_DebugstringKombinatonen)
                End If

                'Alle möglichen Verschaltungen holen
                Dim m_Verschaltungsliste As List(Of Verschaltung) = getVerschaltungen(p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen)

                If .m_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

                'Verschaltung filter
                Select Case .m_VorFilterOption
                    Case Filter.VerschaltungsVorfilter.NurVerschaltungenMitModulverteilern
                        m_Verschaltungsliste = Filter.NurVerschaltungenMitModulverteilern(m_Verschaltungsliste)
                    Case Filter.VerschaltungsVorfilter.NurVerschaltungenMitYSteckern
                        m_Verschaltungsliste = Filter.NurVerschaltungenMitYSteckern(m_Verschaltungsliste)
                    Case Filter.VerschaltungsVorfilter.VerschaltungenMitModulverteilernEntpfernen
                        m_Verschaltungsliste = Filter.VerschaltungenMitModulverteilernEntpfernen(m_Verschaltungsliste)
                    Case Filter.VerschaltungsVorfilter.VerschaltungenOhnePereferiegeraete
                        m_Verschaltungsliste = Filter.VerschaltungenOhnePereferiegeraete(m_Verschaltungsliste)
                    Case Filter.VerschaltungsVorfilter.VerschaltungMitYSteckerEntpfernen
                        m_Verschaltungsliste = Filter.VerschaltungMitYSteckerEntpfernen(m_Verschaltungsliste)
                    ' KeinFilter, and Benutzerdefiniert without a delegate, leave the list as it
                    ' is.
                    Case Filter.VerschaltungsVorfilter.KeinFilter
                    Case Filter.VerschaltungsVorfilter.Benutzerdefiniert
                        If Not .m_Benutzerdefiniert Is Nothing Then
                            m_Verschaltungsliste = .m_Benutzerdefiniert.Invoke(m_Verschaltungsliste)
                        End If
                End Select

                'Wechselrichter nach Hersteller Mischen
                Dim m_dirWechselrichterHersteller As New Dictionary(Of String, List(Of Verschaltung))
                ' Combinations are scaled per group, so when manufacturers may not be mixed, each
                ' result uses inverters of one manufacturer only. Otherwise all wirings form a
                ' single group, which may hold Nothing.
                If (.m_WechselrichterHerstellerNichtMischen = True) AndAlso (Not m_Verschaltungsliste Is Nothing) AndAlso (m_Verschaltungsliste.Count > 0) Then
                    For Each m_verschaltung As Verschaltung In m_Verschaltungsliste
                        If .m_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen
                        ' Dictionary keys may not be Nothing. A wiring whose inverter has no
                        ' manufacturer throws here, and the whole call returns Nothing through the
                        ' handler.
                        If Not m_dirWechselrichterHersteller.ContainsKey(m_verschaltung.Wechselrichter.Hersteller) Then
                            Dim m_verschaltungsliste2 As New List(Of Verschaltung)
                            m_verschaltungsliste2.Add(m_verschaltung)
                            m_dirWechselrichterHersteller.Add(m_verschaltung.Wechselrichter.Hersteller, m_verschaltungsliste2)
                        Else
                            m_dirWechselrichterHersteller.Item(m_verschaltung.Wechselrichter.Hersteller).Add(m_verschaltung)
                        End If
                    Next
                Else
                    m_dirWechselrichterHersteller.Add(String.Empty, m_Verschaltungsliste)
                End If


                'Kombinationen
                Dim m_kombinationen As Kombination.DataList = Nothing
                If m_dirWechselrichterHersteller Is Nothing Then Return Nothing
                For Each m_keyVerschaltungen As String In m_dirWechselrichterHersteller.Keys


                    ' A fresh table per group keeps wirings of different manufacturers from
                    ' competing for the same slots.
                    Dim m_htab As Hashtable = Nothing


                    If .m_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen


                    'Flache Liste füllen -> Hashtable(string,Verschaltung)
                    'Flache Liste mit allen möglichen Verschaltungen erstellen
                    If m_Verschaltungsliste Is Nothing Then
                        'NIX
                    Else
                        For Each m_verschaltung As Verschaltung In m_dirWechselrichterHersteller(m_keyVerschaltungen)
                            ' Variants are looked up by inverter article number. Inverters without
                            ' an entry, or with no map at all, use Standard.
                            Dim m_dirAuslegungVarianteHersteller As Dictionary(Of String, AuslegungsVariante) = p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_AuselgungsVariante
                            Dim m_AuslegungsVariante As AuslegungsVariante = AuslegungsVariante.Standard
                            If Not m_dirAuslegungVarianteHersteller Is Nothing Then
                                If m_dirAuslegungVarianteHersteller.ContainsKey(m_verschaltung.Wechselrichter.Artikelnummer) Then
                                    m_AuslegungsVariante = m_dirAuslegungVarianteHersteller(m_verschaltung.Wechselrichter.Artikelnummer)
                                End If
                            End If
                            ' Position starts at 1.
                            ' m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle bounds how many
                            ' alternatives are kept per module count, and m_anz marks wirings that
                            ' already cover the whole request.
                            fillHashtable(p_UebergabeParameter_getKombinationen.m_SymmetrischeEinspeisungErforderlich, 1, .m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle, m_htab, m_verschaltung, p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor, m_AuslegungsVariante, p_UebergabeParameter_getKombinationen.m_anz, .m_AuslegungCancel)
                        Next

                        If p_UebergabeParameter_getKombinationen.m_schreibeDebugstringVerschaltungenInFlacherTabelle = True Then
                            Debug.schreibeFlacheTabelleInString(m_htab, p_UebergabeParameter_getKombinationen.m_DebugstringVerschaltungenInFlacherTabelle)
                        End If

                        ' Die Hashtable wird umgewandelt in ein Result -  Liste aller möglichen Kombinationen.
                        ' In dieser befinden sich viele Variationen. Daher wird eine filter durchgeführt.
                        ' Dieser Filter sucht aus allen Kombinationen die raus, welche in den Bereichen Spannung und Leistung passen.
                        Dim m_d As Kombination.DataList = StartHochskalieren(p_UebergabeParameter_getKombinationen.m_anz _
                                                                             , p_UebergabeParameter_getKombinationen.m_PhasenSchieflastACseitigignorieren _
                                                                             , p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleACSchieflast_kVA _
                                                                             , m_htab _
                                                                             , p_UebergabeParameter_getKombinationen.m_MaxAnzahlWechselrichterDesZweitenTypes _
                                                                             , p_UebergabeParameter_getKombinationen.m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent _
                                                                             , p_UebergabeParameter_getKombinationen.m_wieVieleLeistungsverhaeltinsseSchlechter _
                                                                             , p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse _
                                                                             , p_UebergabeParameter_getKombinationen.m_BeachteMaxAnzahlBeiHochskallieren _
                                                                             , p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor, p_UebergabeParameter_getKombinationen.m_AuslegungCancel) ' Hochskallieren kann bis zu 1 Minute in Anspruch nehmen.
                        'Die letzten Kombinationen von einem Wechselrichterhesteller küren
                        If (Not m_d Is Nothing) AndAlso (Not m_d.getKombinationen Is Nothing) AndAlso (m_d.getKombinationen.Count > 0) AndAlso (Not p_UebergabeParameter_getKombinationen.m_FiltereKombination Is Nothing) Then
                            ' The custom filter only sees non-empty results, and it receives the
                            ' single-phase and AC imbalance thresholds.
                            m_d = p_UebergabeParameter_getKombinationen.m_FiltereKombination.Invoke(m_d, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleFuerEinPhasigeEinspeisung, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleACSchieflast_kVA)
                        End If
                        'Wenn die Wechselrichterhersteller nicht gemischt werden dürfen. 
                        If (Not m_d Is Nothing) AndAlso (Not m_d.getKombinationen Is Nothing) AndAlso (m_d.getKombinationen.Count > 0) Then
                            ' The result list is created only once some group yields a
                            ' combination, so Nothing comes back when none does.
                            If m_kombinationen Is Nothing Then m_kombinationen = New Kombination.DataList


                            ' Sorting is ascending by inverter count, so the cap below keeps the
                            ' combinations with the fewest inverters. List.Sort is not stable, so
                            ' combinations with equal counts may change order.
                            m_d.getKombinationen.Sort(AddressOf CompareKombiNachAnzWR)


                            ' A cap of zero or less means no cap. The cap applies per manufacturer
                            ' group, so with three groups and a cap of 10, up to 30 combinations
                            ' can be returned.
                            If p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse > 0 AndAlso (m_d.getKombinationen.Count > p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse) Then

                                For i As Integer = 0 To p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse - 1
                                    ' Each kept combination is expanded before it goes into the
                                    ' result.
                                    m_d.getKombination(i).ExpandiereVerschaltungsliste()
                                    m_kombinationen.addKombination(m_d.getKombination(i), 0, p_UebergabeParameter_getKombinationen.m_PhasenSchieflastACseitigignorieren, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleACSchieflast_kVA, True, Nothing)
                                Next

                            Else
                                For Each m_DatakombiACheck As Kombination.Data In m_d.getKombinationen()

                                    If p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel Then
                                        Return Nothing 'Auslegung Abbrechen
                                    End If

                                    m_DatakombiACheck.ExpandiereVerschaltungsliste()
                                    m_kombinationen.addKombination(m_DatakombiACheck, 0, p_UebergabeParameter_getKombinationen.m_PhasenSchieflastACseitigignorieren, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleACSchieflast_kVA, True, Nothing)

                                Next

                            End If
                        End If
                    End If

                Next

                If p_UebergabeParameter_getKombinationen.m_schreibeDebugstringKombinatonen = True Then
                    Debug.schreibeKombinationslisteInString(m_kombinationen, p_UebergabeParameter_getKombinationen.m_DebugstringKombinatonen)
                End If

                Return m_kombinationen
            End With

        Catch ex As Exception
            Console.WriteLine(ex.Message & vbNewLine & ex.StackTrace)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Vergleichsfunktion für die Sort-Funktion
    ''' </summary>
    ''' <param name="x">Kombination1</param>
    ''' <param name="y">Kombination2</param>
    ''' <returns>0: genauso viele Wechselrichter<br/>
    ''' 1: x hat mehr Wechselrichter<br/>
    ''' -1: x hat weniger Wechselrichter</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function CompareKombiNachAnzWR(ByVal x As Object, ByVal y As Object) As Integer
        ' This sorts ascending by inverter count. Both arguments must be Kombination.Data, or the
        ' cast throws.
        If CType(x, Kombination.Data).getAnzahlWechselrichter = CType(y, Kombination.Data).getAnzahlWechselrichter Then
            Return 0
        ElseIf CType(x, Kombination.Data).getAnzahlWechselrichter > CType(y, Kombination.Data).getAnzahlWechselrichter Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Bekommt alle speichout-parameter von &lt;see cref='Auslegung.Auslegung'&gt;Auslegung.Auslegung&lt;/see&gt; weitergereicht um essenzielle Parameter zu bestimmen, 
    ''' welche in der Rückgabeparameter-Klasse &lt;see cref='UebergabeParameter_getVerschaltungen.Uebergabeparameter_getVerschaltungen'&gt;
    ''' UebergabeParameter.UebergabeParameter_getVerschaltungen&lt;/see&gt; abgespeichert werden. Damit erzeugt die Funktion &lt;see cref='getVerschaltungen'&gt;
    ''' ModHochskallieren.getVerschaltungen&lt;/see&gt; erzeugt Verschaltungen, welche durch die UebergabeParameter_getVerschaltungen bestimmt werden.
    ''' </summary>
    ''' <param name="p_UebergabeParameter_getVerschaltungen">speichout-parameter und abzuspeichernde Verschaltungen</param>
    ''' <returns>Liste an Verschaltungen</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function getVerschaltungen(ByRef p_UebergabeParameter_getVerschaltungen As UebergabeParameter.UebergabeParameter_getVerschaltungen) As List(Of Verschaltung)
        If p_UebergabeParameter_getVerschaltungen Is Nothing Then Return Nothing
        With p_UebergabeParameter_getVerschaltungen
            'DataList erstellen
            'die technisch-möglichen Verschaltungen erzeugen
            If .m_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen
            ' This runs in two stages: the technically possible wirings are built first, then
            ' accessories are added to each. The parameter object itself is also handed to the
            ' accessory stage.
            getVerschaltungen = VerschaltungMitZubehoer.getListeVerschaltungenMitZubehoer( _
                ModTechnischMoeglicheVerschaltung.getTechnischMoeglicheVerschaltungen(.m_PVModul, .m_Wechselrichter, .m_Einstrahlung_W_pro_qm, .m_minTemperatur_gradFuerMpp, _
                                                                           .m_maxTemperatur_grad, .m_minLeistungsverhaeltinss_prozent, .m_maxLeistungsverhaeltinss_prozent, _
                                                                           .m_InitialwerteVerwenden, .m_AuslegungCancel, p_UebergabeParameter_getVerschaltungen.m_IstStrangWechsleichterBeachten, _
                                                                           p_UebergabeParameter_getVerschaltungen.m_AuselgungsVariante, .m_listeVonStrangkoppelleitung, .m_MaxAnzahlKnotenpunkteStrangkoppelleitung, .m_VerschiebungsFaktor, _
                                                                           .m_anz, .m_Neigung, .m_Ausrichtung, .m_minTemperatur_gradFuerLeerlauf, Nothing, Nothing, .m_DebugstringTechnischMoeglicheVerschaltungen, .m_schreibeDebugstringTechnischMoeglicheVerschaltungan), _
                .m_anz, .m_ListeVonModulverteilern, .m_ListeVonVerbindern, .m_listeVonFreischaltern, .m_ModulverteilerBevorzugen, .m_Neigung, .m_Ausrichtung, _
                .m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen, .m_AbWievielStringsProASKModulverteilerNotwendig, .m_AuslegungCancel, _
                .m_listeVonStrangkoppelleitung, .m_MaxAnzahlKnotenpunkteStrangkoppelleitung, p_UebergabeParameter_getVerschaltungen.m_AuselgungsVariante, p_UebergabeParameter_getVerschaltungen, .m_DebugstringVerschaltungenMitZubehoer, .m_schreibeDebugstringVerschaltungenMitZubehoer)
        End With
    End Function

#End Region

#Region "Flache Tabellierung der Parameter"

    ''' <summary>
    ''' In dieser Prozedure werden die einzelnen Modulanzahlen des Solarmoduls in Verschaltungen umgewandelt, welche
    ''' dann in ein Hashtable zwischengespeichert werden.<br />
    ''' 
    ''' Beispiel: bei Vorgabe von 36 Modulen werden exemplarisch so Verschaltungen festgelegt: Wr1S18 --> WR1S1*18; Wr2S18 --> WR2S1*18; Wr1S17S1 --> WR1S1*17 + WR2S1*1.<br />
    ''' ZU BEACHTEN: technisch-Moegliche Verschaltung errechnen die möglichen Verschaltungen, also eine Verschaltung WR1S1*17 kann nur dann als "TechnischMoeglich"
    ''' eingestuft werden, wenn man zwei Strangwechselrichter installiert. Würde man Strangweise verschalten, könnte man die Verschaltung WR1S1*17 nur dann erhalten, wenn
    ''' der Wechselrichter mehr als 10 Strangeingänge hätte.<br />
    ''' Ebenso wird vor Verteiler gewägt werden: Benötigt man einen Modulverteiler oder schließt man einen String direkt dem String-Wechselrichter an.
    ''' </summary>
    ''' <param name="p_SymmetrischeEinspeisungErforderlich">Wurden  die Einspeisephasen angegeben. Trifft dies zu, so erhalten wir hier True.</param>
    ''' <param name="p_position">Aktuell einzusetzende Position in der Hashtable</param>
    ''' <param name="p_MaxPosition">Max. belegte Position in der Hashtable</param>
    ''' <param name="p_htab">Die mit Werten zu belegende Hashtable</param>
    ''' <param name="p_ver">Momentane Verschaltung</param>
    ''' <param name="p_MaxAnzahlModule">die maximale Anzahl an Modulen, die maximal in eine Tabellenposition gelegt werden kann.</param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Sub fillHashtable(ByVal p_SymmetrischeEinspeisungErforderlich As Boolean, ByVal p_position As Int32, ByVal p_MaxPosition As Int32, ByRef p_htab As Hashtable, ByVal p_ver As Verschaltung, ByVal p_VerschiebungsFaktor As Double, ByVal p_auslegungVariante As AuslegungsVariante, ByVal p_MaxAnzahlModule As Integer, ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)
        Dim ModulanzahlVorgabe As Integer
        Dim key As String
        Dim differenzLeistungsverhaeltnis As Double

        ' A Nothing wiring is ignored. A Nothing table is created here and handed back through
        ' ByRef, so the first call for a group creates it.
        If p_ver Is Nothing Then Return
        If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
        If p_htab Is Nothing Then p_htab = New Hashtable

        ModulanzahlVorgabe = 1
        ' With And, the inverter's phase count is read even when symmetric feed-in is not
        ' required. Three-phase inverters keep factor 1 in the key.
        If p_SymmetrischeEinspeisungErforderlich And Not (p_ver.Wechselrichter.AnzahlEinspeisePhasen = 3) Then
            ModulanzahlVorgabe = 3
        End If

        ' The key joins slot position and module count, so one module count can hold several
        ' alternative wirings at positions 1, 2, 3 and on. Example: position 1 and a 12-module
        ' wiring give "1_12"; if symmetric feed-in is required and the inverter is not
        ' three-phase, they give "1_36".
        key = p_position.ToString & "_" & (p_ver.ArrAnschlussklemmen.getAnzahlModule(False) * ModulanzahlVorgabe).ToString

        'Kontrollieren ob key in Hashtable vorhanden ist
        If p_htab.ContainsKey(key) Then

            ' This handles wirings that already hold the whole requested module count. A different
            ' inverter always gets a further position, and p_MaxPosition grows with it, so these
            ' are never dropped for lack of slots. The same inverter replaces the stored wiring
            ' only if it has no more strings and a smaller module spread per string.
            If p_ver.ArrAnschlussklemmen.getAnzahlModule(False) = p_MaxAnzahlModule Then
                If p_ver.Wechselrichter.Artikelnummer <> CType(p_htab(key), Verschaltung).Wechselrichter.Artikelnummer Then
                    ' The recursion ends because each call moves to a higher position and the
                    ' table is finite; a free key stops it.
                    fillHashtable(p_SymmetrischeEinspeisungErforderlich, p_position + 1, p_MaxPosition + 1, p_htab, p_ver, p_VerschiebungsFaktor, p_auslegungVariante, p_MaxAnzahlModule, p_AuslegungCancel)
                ElseIf (p_ver.ArrAnschlussklemmen.getAnzahlStraenge <= CType(p_htab(key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge) AndAlso (p_ver.ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang < CType(p_htab(key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang) Then
                    p_htab(key) = p_ver.copy
                End If
            Else
                ' This is the stored ratio minus the new ratio, so a negative value means the new
                ' wiring is better. Example: stored 98.5 and new 99.0 give -0.5.
                differenzLeistungsverhaeltnis = CType(p_htab(key), Verschaltung).getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) - p_ver.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

                ' If the ratios are within 0.001 and the inverters differ, the wiring with fewer
                ' accessories keeps the slot. On a tie the stored wiring stays, and the new one is
                ' not moved to another position.
                If differenzLeistungsverhaeltnis >= -0.001 AndAlso differenzLeistungsverhaeltnis <= 0.001 AndAlso p_ver.Wechselrichter.Artikelnummer <> CType(p_htab(key), Verschaltung).Wechselrichter.Artikelnummer Then
                    If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    'es sollen möglichst wenig Zubehöre verschaltet werden.
                    If p_ver.berechneAnzahlZubehoer < CType(p_htab(key), Verschaltung).berechneAnzahlZubehoer Then
                        p_htab(key) = p_ver
                    End If
                ElseIf differenzLeistungsverhaeltnis = 0 AndAlso p_ver.Wechselrichter.Artikelnummer = CType(p_htab(key), Verschaltung).Wechselrichter.Artikelnummer AndAlso p_ver.ArrAnschlussklemmen.getAnzahlStraenge < CType(p_htab(key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge Then
                    If p_position >= p_MaxPosition Then
                        p_htab(key) = p_ver
                    Else
                        fillHashtable(p_SymmetrischeEinspeisungErforderlich, p_position + 1, p_MaxPosition, p_htab, p_ver, p_VerschiebungsFaktor, p_auslegungVariante, p_MaxAnzahlModule, p_AuslegungCancel)
                        If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    End If
                ElseIf differenzLeistungsverhaeltnis = 0 AndAlso p_auslegungVariante = AuslegungsVariante.SputnikMTSerieSymmetrisch AndAlso p_ver.Wechselrichter.Artikelnummer = CType(p_htab(key), Verschaltung).Wechselrichter.Artikelnummer AndAlso p_ver.ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge AndAlso CType(p_htab(key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang > p_ver.ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang Then
                    If p_position >= p_MaxPosition Then
                        p_htab(key) = p_ver
                    Else
                        fillHashtable(p_SymmetrischeEinspeisungErforderlich, p_position + 1, p_MaxPosition, p_htab, p_ver, p_VerschiebungsFaktor, p_auslegungVariante, p_MaxAnzahlModule, p_AuslegungCancel)
                        If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    End If
                ElseIf differenzLeistungsverhaeltnis = 0 AndAlso p_ver.Wechselrichter.Artikelnummer = CType(p_htab(key), Verschaltung).Wechselrichter.Artikelnummer Then
                    'wenn sonst alles gleich wäre: es sollen möglichst wenig Zubehöre verschaltet werden.
                    If p_ver.berechneAnzahlZubehoer < CType(p_htab(key), Verschaltung).berechneAnzahlZubehoer Then
                        p_htab(key) = p_ver
                    End If
                ElseIf differenzLeistungsverhaeltnis < 0 Then
                    If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    If p_position >= p_MaxPosition Then
                        p_htab(key) = p_ver
                    Else
                        ' The stored wiring moves down to the next position before this slot is
                        ' overwritten. The argument is read from the table before the call, so the
                        ' old entry survives the move. At the last position the old entry is
                        ' dropped instead.
                        fillHashtable(p_SymmetrischeEinspeisungErforderlich, p_position + 1, p_MaxPosition, p_htab, CType(p_htab(key), Verschaltung), p_VerschiebungsFaktor, p_auslegungVariante, p_MaxAnzahlModule, p_AuslegungCancel)
                        If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    End If
                    p_htab(key) = p_ver
                ElseIf Not Verschaltung.Equals(p_ver, CType(p_htab(key), Verschaltung)) Then
                    If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    If p_position >= p_MaxPosition Then
                        ' At the last position the stored, better wiring is kept and this one is dropped.
                        If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
                    Else
                        fillHashtable(p_SymmetrischeEinspeisungErforderlich, p_position + 1, p_MaxPosition, p_htab, p_ver, p_VerschiebungsFaktor, p_auslegungVariante, p_MaxAnzahlModule, p_AuslegungCancel)
                    End If
                End If
            End If

        Else
            'Key existiert nicht: Key und Value zur Hashtable hinzufügen.
            If p_AuslegungCancel.Cancel Then Return 'Auslegung Abbrechen
            ' This is the first wiring stored for this position and module count.
            p_htab.Add(key, p_ver)

        End If

    End Sub

#End Region

#Region "Hochskallieren"


    ''' <summary>
    ''' Alle möglichen Verschaltungen, die aus einer Lösung der "Rucksack-Packerei" entwendet werden können, 
    ''' werden hier zusammengesetzt und bereinigt.
    ''' </summary>
    ''' <param name="p_GewuenschteModulanzahl">Momentane Modulanzahl die mittels des p_htab interpretiert wird.</param>
    ''' <param name="p_htab">Hashtable die alle Ergebnisse des "Rucksack-Problems" enthält</param>
    ''' <param name="p_MaxAnzahlWechselrichterDesZweitenTypes">bei Betrachtung Zweier Wechselrichtertypen. Vorgabewert der Maximalen Anzahl des zweiten WR Typen</param>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function StartHochskalieren(ByVal p_GewuenschteModulanzahl As Integer, ByVal p_PhasenSchieflastACseitigignorieren As Boolean _
                               , ByVal p_MaximaleSchwelleACSchieflast_kVA As Double _
                               , ByVal p_htab As Hashtable _
                               , ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer _
                               , ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double _
                               , ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer _
                               , ByVal p_MaxAnzahlErgebnisse As Integer _
                               , ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean _
                               , ByVal p_VerschiebungsFaktor As Double _
                               , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
                                ) As Kombination.DataList


        Dim z As Integer = 0
        Dim i As Integer = 0
        Dim dir As IDictionaryEnumerator

        Dim DataList1 As New Kombination.DataList

        Dim m_AlleVerschaltungenMitZweiWRTypen As List(Of Verschaltung)

        If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

        ' With no tabulated wirings there is nothing to scale, so Nothing is returned rather than
        ' an empty list.
        If p_htab Is Nothing OrElse p_htab.Count = 0 Then Return Nothing

        'Flache Tabelle in eine Liste übernehmen
        m_AlleVerschaltungenMitZweiWRTypen = New List(Of Verschaltung)
        ' Hashtable gives no enumeration order, so ties between equal ratios in the later stages
        ' resolve in this arbitrary order.
        dir = p_htab.GetEnumerator
        While dir.MoveNext
            m_AlleVerschaltungenMitZweiWRTypen.Add(CType(dir.Value, Verschaltung))
        End While

        '#########################################################
        'Eine WR Art verschalten
        '#########################################################
        If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen
        ' One inverter type is tried first. The two- and three-type stages run only while fewer
        ' than p_MaxAnzahlErgebnisse candidates have been found, or always when the cap is not
        ' honoured during scaling.
        z = verschalteModulanzahlAufEinenWRTyp(p_GewuenschteModulanzahl _
                                              , p_PhasenSchieflastACseitigignorieren _
                                              , p_MaximaleSchwelleACSchieflast_kVA _
                                              , m_AlleVerschaltungenMitZweiWRTypen _
                                              , DataList1 _
                                              , p_BeachteMaxAnzahlBeiHochskallieren _
                                              , p_AuslegungCancel _
                                              )
        ' i counts candidates offered to addKombination, whether or not the list kept them.
        i += z

        If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

        '#########################################################
        'Zwei WR Arten verschalten
        '#########################################################
        If i < p_MaxAnzahlErgebnisse OrElse Not p_BeachteMaxAnzahlBeiHochskallieren Then
            ' p_MaxAnzahlWechselrichterDesZweitenTypes bounds how often the second wiring may
            ' repeat.
            z = verschalteModulanzahlAufZweiWRTypen( _
                p_GewuenschteModulanzahl _
                , p_PhasenSchieflastACseitigignorieren _
                , p_MaximaleSchwelleACSchieflast_kVA _
                , m_AlleVerschaltungenMitZweiWRTypen _
                , DataList1 _
                , p_MaxAnzahlWechselrichterDesZweitenTypes _
                , p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent _
                , p_VerschiebungsFaktor _
                , p_AuslegungCancel _
                )
            i += z
        End If

        If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

        '#########################################################
        'Drei WR Arten verschalten
        '#########################################################
        If i < p_MaxAnzahlErgebnisse OrElse Not p_BeachteMaxAnzahlBeiHochskallieren Then
            z = verschalteModulanzahlAufDreiWRTypen( _
                p_GewuenschteModulanzahl _
                , p_PhasenSchieflastACseitigignorieren _
                , p_MaximaleSchwelleACSchieflast_kVA _
                , m_AlleVerschaltungenMitZweiWRTypen _
                , DataList1 _
                , p_wieVieleLeistungsverhaeltinsseSchlechter _
                , p_MaxAnzahlWechselrichterDesZweitenTypes _
                , p_VerschiebungsFaktor _
                , p_AuslegungCancel _
                )
            i += z

            If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen
        End If

        Return DataList1
    End Function


    ''' <summary>
    ''' Es sollen nur Verschaltungen gleicher Verschaltungsart in das Ergenis mit einfließen
    ''' </summary>
    ''' <param name="p_Modulanzahl">Vorgabewert der gewünschten Modulanzahl</param>
    ''' <param name="p_PhasenSchieflastACseitigignorieren">Soll die AC-Phasenschieflast ignoriert werden?</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Welche Phasenschieflast wird bei Einstrahlung auf alle Phasen ignoriert?</param>
    ''' <param name="p_Verschaltungsliste">Vorgabewert aller möglichen Verschaltungen</param>
    ''' <param name="r_KombiList">Bidirektionaler Wert der die ermittelten Kombinationen = Verschaltung + Anzahl enthält.</param>
    ''' <param name="p_BeachteMaxAnzahlBeiHochskallieren">Es soll nach Gewünschten Modulanzahl Verschaltet werden (p_BeachteMaxAnzahlBeiHochskallieren=False) oder auch über p_MaxAnzahlBeiHochskallieren hinaus gegangen werden.</param>
    ''' <returns>Anzahl der gefundenen Verschaltungen</returns>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function verschalteModulanzahlAufEinenWRTyp _
        (ByVal p_Modulanzahl As Integer _
            , ByVal p_PhasenSchieflastACseitigignorieren As Boolean _
            , ByVal p_MaximaleSchwelleACSchieflast_kVA As Double _
            , ByVal p_Verschaltungsliste As List(Of Verschaltung) _
            , ByRef r_KombiList As Kombination.DataList _
            , ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean _
            , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
            ) As Integer


        Dim anzahlGefunden, modulanzahlVerschaltung As Integer

        anzahlGefunden = 0

        'Verschaltung mit einem Anzahl an Modulen ergänzen
        For Each m_verschaltung As Verschaltung In p_Verschaltungsliste

            If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

            Dim m_neueVerschaltung As Verschaltung = m_verschaltung.copy

            modulanzahlVerschaltung = m_verschaltung.ArrAnschlussklemmen.getAnzahlModule(False)
            ' A wiring that already holds the whole module count becomes a combination with count
            ' 1.
            If modulanzahlVerschaltung = p_Modulanzahl Then
                Dim d2 As New Kombination.Data
                d2.addVerschaltung(m_neueVerschaltung, 1)
                r_KombiList.addKombination(d2, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)
                anzahlGefunden += 1
            End If

        Next


        ' The multiples pass runs only with five or fewer exact matches, or whenever the cap is
        ' not honoured.
        If anzahlGefunden <= 5 OrElse p_BeachteMaxAnzahlBeiHochskallieren = False Then

            For Each m_verschaltung As Verschaltung In p_Verschaltungsliste
                Dim m_Modulanzahl As Integer
                'Verschaltung mit mehreren Anzahl an Modulen vervielfachen um dann auf die Gewünschte Modulanzahl zu kommen
                Dim m_neueVerschaltung As Verschaltung = m_verschaltung.copy

                If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

                m_Modulanzahl = m_verschaltung.ArrAnschlussklemmen.getAnzahlModule(False)

                ' Wirings with zero modules are skipped, since Mod by zero would throw.
                If m_Modulanzahl > 0 Then
                    If (p_Modulanzahl Mod m_Modulanzahl = 0) AndAlso m_Modulanzahl <> p_Modulanzahl Then
                        Dim anzahlKopien As Integer
                        ' Example: 36 modules and a 12-module wiring give three copies of it.
                        ' Exact matches were already offered above and are skipped here.
                        anzahlKopien = p_Modulanzahl \ m_Modulanzahl

                        Dim d2 As New Kombination.Data
                        d2.addVerschaltung(m_neueVerschaltung, anzahlKopien)
                        r_KombiList.addKombination(d2, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)
                        anzahlGefunden += 1
                    End If
                End If

            Next

        End If
        Return anzahlGefunden
    End Function

    ''' <summary>
    ''' Sobald eine Kombination gefunden wird, die mit mehreren Verschaltungen gefüllt sind, zwei oder mehr, wird 
    ''' hier eine Kombination zweier verschaltungen ausgelegt.
    ''' </summary>
    ''' <param name="p_Modulanzahl">Momentan zu verschaltende Modulanzahl.</param>
    ''' <param name="p_PhasenSchieflastACseitigignorieren">Soll die AC-Phasenschieflast ignoriert werden?</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Welche Phasenschieflast wird bei Einstrahlung auf alle Phasen ignoriert?</param>
    ''' <param name="p_Verschaltungsliste">Liste aller möglichen Verschaltungen</param>
    ''' <param name="r_KombiList">Bidirektionaler Wert der die ermittelten Kombinationen = Verschaltung + Anzahl enthält.</param>
    ''' <param name="p_maxAnzVerschaltungB">Jede zweite Verschaltug soll max. so oft vorhanden sein</param>
    ''' <returns>Die berechnete, mögliche Anzahl an Verschaltungen</returns>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function verschalteModulanzahlAufZweiWRTypen _
        ( ByVal p_Modulanzahl As Integer _
        , ByVal p_PhasenSchieflastACseitigignorieren As Boolean _
        , ByVal p_MaximaleSchwelleACSchieflast_kVA As Double _
        , ByVal p_Verschaltungsliste As List(Of Verschaltung) _
        , ByRef r_KombiList As Kombination.DataList _
        , ByVal p_maxAnzVerschaltungB As Integer _
        , ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double _
        , ByVal p_VerschiebungsFaktor As Double _
        , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
        ) As Integer


        Dim z As Integer = 0
        Dim modModVerschA As Integer 'Mod Anzahl Modulen an Verschaltung A
        Dim ModulanzahlVerschaltungB As Integer 'berechnete Modulanzahl an Verschaltung B

        Dim ModulanzahlVerschaltungsAnzahlBgesamt As Integer 'Anzahl Modulen an Verschaltungen B
        Dim Leistungsverhaeltnis_proz As Double 'Leistungsverhältniss der besten Verschaltung
        Dim Leistungsverhaeltnis_proz_Verschaltung_B As Double
        Dim anzahl As Integer

        If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

        ' anzahl and anzGesRueck stay 1, so each combination holds at least one of each wiring.
        anzahl = 1
        Dim anzGesRueck As Integer
        Dim MaxAnzahlVerschaltungBGesamt As Integer


        For Each m_verschaltungA As Verschaltung In p_Verschaltungsliste 'Verschaltung für 1. WR Typ
            If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen


            modModVerschA = m_verschaltungA.ArrAnschlussklemmen.getAnzahlModule(False)

            If modModVerschA <> 0 Then
                ' This is the upper bound for the count of wiring A. Example: 36 modules at 10 per
                ' A give ceil(3.6) = 4.
                MaxAnzahlVerschaltungBGesamt = CInt(Math.Ceiling(p_Modulanzahl / modModVerschA))
                anzGesRueck = 1

                Leistungsverhaeltnis_proz = m_verschaltungA.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

                ' One copy of A is shared by every combination built for it, while B is copied per
                ' combination.
                Dim verschaltungA_kopie As Verschaltung = m_verschaltungA.copy

                ' B runs over the same list as A, so A and B can be the same wiring, and each pair
                ' is met in both orders.
                For Each m_verschaltungB As Verschaltung In p_Verschaltungsliste 'Verschaltung für 2. WR Typ
                    If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

                    ModulanzahlVerschaltungsAnzahlBgesamt = m_verschaltungB.ArrAnschlussklemmen.getAnzahlModule(False)

                    If ModulanzahlVerschaltungsAnzahlBgesamt <> 0 Then

                        ''Verschaltung B
                        For verschaltungAAnzahl As Integer = anzGesRueck To MaxAnzahlVerschaltungBGesamt
                            If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen
                            For verschaltungBAnzahl As Integer = anzahl To p_maxAnzVerschaltungB

                                ' Example: 2 × 10 + 2 × 8 = 36 matches. The sum grows with B's
                                ' count, so the B loop stops once it passes the target.
                                ModulanzahlVerschaltungB = verschaltungAAnzahl * modModVerschA + verschaltungBAnzahl * ModulanzahlVerschaltungsAnzahlBgesamt
                                If ModulanzahlVerschaltungB < p_Modulanzahl Then
                                    Continue For
                                ElseIf ModulanzahlVerschaltungB > p_Modulanzahl Then
                                    Exit For
                                End If

                                Dim verschaltungB_kopie As Verschaltung = m_verschaltungB.copy

                                Leistungsverhaeltnis_proz_Verschaltung_B = m_verschaltungB.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

                                ' Pairs whose ratios differ by more than the allowed percentage
                                ' points are dropped.
                                If Math.Abs(Leistungsverhaeltnis_proz - Leistungsverhaeltnis_proz_Verschaltung_B) > p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent Then
                                    Continue For
                                Else
                                    Dim d As New Kombination.Data ' NEUE OPTIMIERUNG

                                    d.addVerschaltung(verschaltungA_kopie, verschaltungAAnzahl)
                                    d.addVerschaltung(verschaltungB_kopie, verschaltungBAnzahl)
                                    r_KombiList.addKombination(d, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)
                                    z += 1
                                End If
                            Next
                        Next
                    End If

                Next

            End If

        Next

        If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

        Return z
    End Function

    ''' <summary>
    ''' Die von &lt;See cref='verschalteModulanzahlAufEinenWRTyp'&gt; verschalteModulanzahlAufEinenWRTyp&lt;/See&gt;
    ''' und &lt;See cref='verschalteModulanzahlAufZweiWRTypen'&gt; verschalteModulanzahlAufZweiWRTypen&lt;/See&gt;
    ''' gewonnenen Verschaltungen liegen in einer linearen Tabelle vor, welche dann anhand der Anzahl Module in bis zu
    ''' drei verschiedene Verschaltugsmenge gemischt wird.
    ''' </summary>
    ''' <param name="p_Modulanzahl">Vorgabewert an auszulegenden Modulanzahl</param>
    ''' <param name="p_PhasenSchieflastACseitigignorieren">Soll die AC-Phasenschieflast ignoriert werden?</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Welche Phasenschieflast wird bei Einstrahlung auf alle Phasen ignoriert?</param>
    ''' <param name="p_Verschaltungsliste">Linear sortierte Daten, welche als Verschaltung in der Hashtable abgelegt sind.</param>
    ''' <param name="r_KombiList">Bidirektionaler Wert der die ermittelten Kombinationen = Verschaltung + Anzahl enthält.</param>
    ''' <param name="p_wieVieleLeistungsverhaeltinsseSchlechter">Es sollen nur Verschaltungen gleicher/ähnlicher Verschaltungsart in das Ergenis mit einfließen</param>
    ''' <param name="p_MaxAnzahlWechselrichterDesZweitenTypes">p_maxAnzVerschaltungB</param>
    ''' <returns>Die möglich Anzahl an gefundenen Verschaltungen.</returns>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function verschalteModulanzahlAufDreiWRTypen _
        ( _
            ByVal p_Modulanzahl As Integer _
            , ByVal p_PhasenSchieflastACseitigignorieren As Boolean _
            , ByVal p_MaximaleSchwelleACSchieflast_kVA As Double _
            , ByVal p_Verschaltungsliste As List(Of Verschaltung) _
            , ByRef r_KombiList As Kombination.DataList _
            , ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer _
            , ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer _
            , ByVal p_VerschiebungsFaktor As Double _
            , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
        ) As Integer


        Dim anzahlVerschaltungA As Integer 'Anzahl an Verschaltungen A
        Dim y As Integer
        Dim modModVerschA As Integer 'Mod Anzahl Modulen an Verschaltung A
        Dim modVerschTeilezweivonA As Integer 'Gesamtanzahl an Verschaltungen B 
        y = 0

        If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen


        Dim arrIgnoreDoppelteEinfuegungen As List(Of String) = Nothing

        ' This makes p_wieVieleLeistungsverhaeltinsseSchlechter + 1 passes. Each pass records its
        ' chosen wiring in arrIgnoreDoppelteEinfuegungen and hands that list to the next search.
        For erlaubteLeistungsverhaeltnissSchwankungAus1ProzentStuecken As Integer = 0 To p_wieVieleLeistungsverhaeltinsseSchlechter
            If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen
            Dim besteVerschaltung As New Verschaltung
            Dim verschaltungB As New Verschaltung
            Dim verschaltungC As New Verschaltung

            besteVerschaltung = getBesteVerschaltungAusFlacherTabelle(p_Modulanzahl, p_Verschaltungsliste, p_VerschiebungsFaktor, p_AuslegungCancel, arrIgnoreDoppelteEinfuegungen)
            ' If no wiring fits within the requested module count, this pass yields nothing.
            If besteVerschaltung Is Nothing Then Continue For
            besteVerschaltung = besteVerschaltung.copy

            modModVerschA = besteVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False)

            If modModVerschA <> 0 Then

                modVerschTeilezweivonA = CInt(Math.Floor(p_Modulanzahl / besteVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False))) 'Die maximal mögluche Anzahl beider verschiedenen Verschaltungen A, welche in eine Anlage passen

                For verschalteAAnzahl As Integer = 0 To modVerschTeilezweivonA

                    Dim keyA As String
                    keyA = besteVerschaltung.ToString

                    ' The count of A runs from floor(N / a) down to 0. Example: 36 modules at 10
                    ' per A give 3, 2 and 1, leaving 6, 16 and 26 modules; count 0 is skipped.
                    anzahlVerschaltungA = CInt(Math.Floor(p_Modulanzahl / modModVerschA) - verschalteAAnzahl)

                    If anzahlVerschaltungA > 0 Then
                        'Restmodule durch einen Anderen WR verschalten lassen
                        Dim restModulanzahl As Integer = p_Modulanzahl - anzahlVerschaltungA * modModVerschA 'Modulanzahl die dem anderen Wechselrichtertypen zur Verfügung stehen.

                        ' When A divides the module count exactly, nothing is left over, so this
                        ' stage only yields combinations with a remainder.
                        If restModulanzahl > 0 Then
                            Dim erhalteneModuleAnzahlMitTyp1Verschaltungen As Integer = 0

                            ' The remainder must be filled by one wiring repeated up to
                            ' p_MaxAnzahlWechselrichterDesZweitenTypes times plus one further
                            ' wiring taken once.
                            If istModulanzahlVerschaltbarAufZweiVerschaltungen(restModulanzahl, p_Verschaltungsliste, erhalteneModuleAnzahlMitTyp1Verschaltungen, verschaltungB, verschaltungC, p_MaxAnzahlWechselrichterDesZweitenTypes, p_VerschiebungsFaktor, p_AuslegungCancel) Then

                                Dim dneu As New Kombination.Data

                                dneu.addVerschaltung(besteVerschaltung, anzahlVerschaltungA)

                                If p_AuslegungCancel.Cancel Then Return 0 'Auslegung Abbrechen

                                ' verschaltungB is the repeated wiring and verschaltungC the
                                ' single one. Both are the list objects themselves, not copies.
                                dneu.addVerschaltung(verschaltungB, erhalteneModuleAnzahlMitTyp1Verschaltungen)
                                dneu.addVerschaltung(verschaltungC, 1)
                                r_KombiList.addKombination(dneu, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)
                                y += 1
                            End If

                        End If
                    End If

                Next

                If Not besteVerschaltung Is Nothing Then
                    If arrIgnoreDoppelteEinfuegungen Is Nothing Then
                        arrIgnoreDoppelteEinfuegungen = New List(Of String)
                        arrIgnoreDoppelteEinfuegungen.Add(besteVerschaltung.ToString(True, p_VerschiebungsFaktor))
                    Else
                        arrIgnoreDoppelteEinfuegungen.Add(besteVerschaltung.ToString(True, p_VerschiebungsFaktor))
                    End If
                End If

            End If

        Next


        Return y
    End Function

    ''' <summary>
    ''' Die von &lt;See cref='verschalteModulanzahlAufEinenWRTyp'&gt; verschalteModulanzahlAufEinenWRTyp&lt;/See&gt;
    ''' und &lt;See cref='verschalteModulanzahlAufZweiWRTypen'&gt; verschalteModulanzahlAufZweiWRTypen&lt;/See&gt;
    ''' gewonnenen Verschaltungen liegen in einer flachen Tabelle vor. &lt;See cref='istModulanzahlVerschaltbarAufZweiVerschaltungen'&gt;
    ''' istModulanzahlVerschaltbarAufZweiVerschaltungen&lt;/See&gt; soll eine Simple Abfrage weitergehen, ob bei einer gewünschten, noch nicht genutzen
    ''' Modulanzahl eine noch nicht genutzter Wechselrichter verschaltet werden soll oder die neue Modulanzahl (gleich): dieselbe ist, wie der
    ''' schon bestehende Wechselrichter ist.
    ''' </summary>
    ''' <param name="p_Modulanzahl">Vorgabewert an auszulegenden Modulanzahl</param>
    ''' <param name="p_Verschaltungsliste">Linear sortierte Daten, welche als Verschaltung in der Hashtable abgelegt sind.</param>
    ''' <param name="p_AnzahlVerschaltungAWennAufNurEinenWRTyp">Um eine Kombination stabil zu halten muss gezählt werden ob und wie oft überhaupt ein WR verbaut ist.</param>
    ''' <param name="p_VerschaltungA">Per Reference zu füllende Verschaltung A</param>
    ''' <param name="p_VerschaltungB">Per Reference zu füllende Verschaltung B</param>
    ''' <param name="p_MaxAnzahlWechselrichterDesZweitenTypes">Wieviele WR der 2 WR-Typ max. erlaubt sein sollen.</param>
    ''' <returns>Ja, wenn es mit zwei Verschaltungen umsetzbar ist, nein, wenn die Suche misslang</returns>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function istModulanzahlVerschaltbarAufZweiVerschaltungen(ByVal p_Modulanzahl As Integer _
                                                           , ByVal p_Verschaltungsliste As List(Of Verschaltung) _
                                                           , ByRef p_AnzahlVerschaltungAWennAufNurEinenWRTyp As Integer _
                                                           , ByRef p_VerschaltungA As Verschaltung _
                                                           , ByRef p_VerschaltungB As Verschaltung _
                                                           , ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer _
                                                           , ByVal p_VerschiebungsFaktor As Double _
                                                           , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
                                                           ) As Boolean
        ' VerschaltungB = Grundlage; VerschaltungA = z.B. alle Strings an einen Wechselrichtertypen verschaltet (nur ein WR verschaltet)

        Dim modModVerschaltungA As Integer 'Mod Anzahl Modulen an Verschaltung A
        Dim anzahlAllerVerschaltungAAufWRTyp2 As Integer 'AnzahlModulen an Verschaltungen A gesamt
        Dim LeistungsverhaeltnissVerschaltungA As Double
        Dim ModVerA_Leistung_W As Double
        Dim leistung_W As Double
        Dim LeistungsverhaeltnisVerschaltungBGes As Double
        Dim ErsteKorrekteVerschaltungGefunden As Boolean = False


        If p_AuslegungCancel.Cancel Then Return False 'Auslegung Abbrechen


        If ErsteKorrekteVerschaltungGefunden = False Then
            ' Starting at Double.MinValue lets the first fitting pair be taken.
            Dim besteVerschaltung_minLeistungsverhaeltniss_prozent As Double = Double.MinValue

            For Each verschaltungA As Verschaltung In p_Verschaltungsliste

                'ModModVerschaltungA => Modanzahl der Verschaltung 
                modModVerschaltungA = verschaltungA.ArrAnschlussklemmen.getAnzahlModule(False)
                ModVerA_Leistung_W = verschaltungA.getGesamtPVLeistung_W(False)
                LeistungsverhaeltnissVerschaltungA = verschaltungA.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor)

                If p_AuslegungCancel.Cancel Then Return False 'Auslegung Abbrechen

                For Each verschaltungB As Verschaltung In p_Verschaltungsliste

                    If p_AuslegungCancel.Cancel Then Return False 'Auslegung Abbrechen

                    ' With p_MaxAnzahlWechselrichterDesZweitenTypes below 1, no pair is tried and
                    ' False is returned.
                    For anzahlWR_Typ_1 As Integer = 1 To p_MaxAnzahlWechselrichterDesZweitenTypes

                        anzahlAllerVerschaltungAAufWRTyp2 = anzahlWR_Typ_1 * modModVerschaltungA

                        ' Only exact fits count: n copies of A plus one B must equal the
                        ' remainder. Example: a remainder of 26 = 2 × 8 + 10.
                        If (anzahlAllerVerschaltungAAufWRTyp2 + verschaltungB.ArrAnschlussklemmen.getAnzahlModule(False)) = p_Modulanzahl Then
                            ErsteKorrekteVerschaltungGefunden = True

                            leistung_W = verschaltungB.getGesamtPVLeistung_W(False)
                            LeistungsverhaeltnisVerschaltungBGes = ((LeistungsverhaeltnissVerschaltungA * anzahlWR_Typ_1 * ModVerA_Leistung_W + verschaltungB.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor) * leistung_W) / (anzahlWR_Typ_1 * ModVerA_Leistung_W + leistung_W))

                            ' Among all fitting pairs, the one with the highest combined ratio
                            ' wins, and the earlier pair keeps a tie. A and B may be the same
                            ' wiring.
                            If besteVerschaltung_minLeistungsverhaeltniss_prozent < LeistungsverhaeltnisVerschaltungBGes Then
                                p_AnzahlVerschaltungAWennAufNurEinenWRTyp = anzahlWR_Typ_1
                                p_VerschaltungA = verschaltungA
                                p_VerschaltungB = verschaltungB
                                besteVerschaltung_minLeistungsverhaeltniss_prozent = LeistungsverhaeltnisVerschaltungBGes
                            End If

                        End If
                    Next 'anzahlWR_Typ_1
                Next

            Next
        End If
        Return ErsteKorrekteVerschaltungGefunden
    End Function

    ''' <summary>
    ''' In dieser Prozedure wird die beste Verschaltung ausgesucht
    ''' </summary>
    ''' <param name="p_Modulanzahl">Zu füllende Modulanzahl</param>
    ''' <param name="p_Verschaltungsliste">Liste mit allen Verschaltungen</param>
    ''' <param name="p_VerschiebungsFaktor">Verschiebungsfaktor für die Berechnung des Leistungsverhältnisses</param>
    ''' <returns>Die Verschaltung mit dem besten Leistungsverhältnis oder Nothing.</returns>
    ''' <remarks>Hier wird EINE(!) Verschaltung ausgewählt, welche im Anschluss vervielfacht wird, um die gesuchte Modulanzahl zu füllen.</remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Function getBesteVerschaltungAusFlacherTabelle(ByVal p_Modulanzahl As Integer _
                                                           , ByVal p_Verschaltungsliste As List(Of Verschaltung) _
                                                           , ByVal p_VerschiebungsFaktor As Double _
                                                           , ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel _
                                                           , Optional ByVal p_arrIgnoreKeys As List(Of String) = Nothing _
                                                           ) As Verschaltung

        Dim besteVerschaltung As Verschaltung = Nothing
        For Each m_verschaltung As Verschaltung In p_Verschaltungsliste

            If p_AuslegungCancel.Cancel Then Return Nothing 'Auslegung Abbrechen

            ' Only wirings no larger than the requested module count qualify. The highest ratio
            ' wins, and the first one found keeps a tie.
            If m_verschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_Modulanzahl Then

                If p_arrIgnoreKeys Is Nothing Then
                    'wenn nicht ignoriert werden muss
                    If besteVerschaltung Is Nothing Then
                        besteVerschaltung = m_verschaltung
                    ElseIf besteVerschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) < m_verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                        besteVerschaltung = m_verschaltung
                    End If
                Else
                    If p_arrIgnoreKeys.Contains(m_verschaltung.ToString) = False Then
                        If besteVerschaltung Is Nothing Then
                            besteVerschaltung = m_verschaltung
                        ElseIf besteVerschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) < m_verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                            besteVerschaltung = m_verschaltung
                        End If
                    End If
                End If
            End If
        Next

        Return besteVerschaltung
    End Function


#End Region


End Module
End Namespace
