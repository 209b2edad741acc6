Imports Galnelio.Auslegung
Imports Galnelio.Auslegung.MehrereDaecher
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Interface.Elektrik

Public Class AuslegungTests

    Friend Shared Function Modul() As TestPVModul
        ' Crystalline 60-cell module, 300 Wp.
        Return New TestPVModul With {.Artikelnummer = "PVM-300", .Hersteller = "Test", .TypText = "300",
            .Pmpp_W = 300D, .Uoc_V = 39.5D, .Umpp_V = 32.5D, .Isc_A = 9.8D, .Impp_A = 9.25D,
            .TK_Uoc_VproK = -0.12D, .TK_Umpp_VproK = -0.15D, .TK_Isc_AproK = 0.005D, .TK_Impp_AproK = 0.004D,
            .UmaxSystem_V = 1000D, .ZellenInReihe = 60, .Breite_mm = 992D, .Laenge_mm = 1650D,
            .Zellenmaterial = Galnelio.Typ.Zellenmaterial.SILIZIUM}
    End Function

    Private Shared Function Tracker() As TestMPPTracker
        Return New TestMPPTracker With {.AnzahlAnschlussklemmen = 2, .IdcMax_A = 20D, .IscMax_A = 25D, .PdcMax_W = 6000D}
    End Function

    Friend Shared Function Wechselrichter(ByVal p_Artikelnummer As String, ByVal p_AnzahlTracker As Integer, ByVal p_PacNenn_VA As Decimal) As TestWechselrichter
        Dim l_WR As New TestWechselrichter With {.Artikelnummer = p_Artikelnummer, .Hersteller = "Test", .TypText = p_Artikelnummer,
            .UdcMax_V = 1000D, .UmppMin_V = 200D, .UmppMax_V = 800D, .UStartMin = 150D,
            .PacNenn_VA = p_PacNenn_VA, .PacMax_VA = p_PacNenn_VA, .PdcNenn_W = p_PacNenn_VA * 1.03D, .AnzahlEinspeisePhasen = 3}
        For i As Integer = 1 To p_AnzahlTracker
            l_WR.ListMPPTracker.Add(Tracker())
        Next
        Return l_WR
    End Function

    Private Shared Function Parameter(ByVal p_Daecher As List(Of DachInfo), ByVal ParamArray p_WR() As IWechselrichter) As UebergabeParameter_getKombinationen
        ' As omron.ergebnis's AuslegungsService sets them for the multi-roof design.
        Dim l_Parameter As New UebergabeParameter_getKombinationen With {
            .m_Wechselrichter = p_WR.ToList(),
            .m_Einstrahlung_W_pro_qm = 1000.0,
            .m_InitialwerteVerwenden = True,
            .m_IstStrangWechsleichterBeachten = False,
            .m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1,
            .m_ModulverteilerBevorzugen = True,
            .m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = True,
            .m_ZweiStufigeModulverteilerZulaessig = False,
            .m_minTemperatur_gradFuerMpp = -10,
            .m_minTemperatur_gradFuerLeerlauf = -10,
            .m_maxTemperatur_grad = 70,
            .m_minLeistungsverhaeltinss_prozent = 80,
            .m_maxLeistungsverhaeltinss_prozent = 120,
            .m_MaxAnzahlErgebnisse = 5000,
            .m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle = 1,
            .m_MaxAnzahlWechselrichterDesZweitenTypes = 5,
            .m_MaximaleSchwelleACSchieflast_kVA = 4.6,
            .m_MaximaleSchwelleFuerEinPhasigeEinspeisung = 13.86,
            .m_PhasenSchieflastACseitigignorieren = True,
            .m_SymmetrischeEinspeisungErforderlich = False,
            .m_VorFilterOption = Galnelio.Auslegung.Module.Filter.VerschaltungsVorfilter.KeinFilter,
            .m_WechselrichterHerstellerNichtMischen = False,
            .m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = 20.0,
            .m_ListeDachInfo = p_Daecher,
            .m_wieVieleLeistungsverhaeltinsseSchlechter = 10}
        l_Parameter.m_AbWievielStringsProASKModulverteilerNotwendig = New Dictionary(Of String, Integer)
        For Each l_WR In p_WR
            l_Parameter.m_AbWievielStringsProASKModulverteilerNotwendig.Add(l_WR.Artikelnummer, 1)
        Next
        Return l_Parameter
    End Function

    Private Shared Function Dach(ByVal p_ID As Integer, ByVal p_Anzahl As Integer, ByVal p_Neigung As Double, ByVal p_Ausrichtung As Double) As DachInfo
        Return New DachInfo With {.DachID = p_ID, .AnzahlModule = p_Anzahl, .Neigung = p_Neigung, .Ausrichtung = p_Ausrichtung, .IPVModul = Modul()}
    End Function

    ''' <summary>
    ''' Every string of every wiring stays in the inverter's MPP window at the hot and cold limits, below its maximum
    ''' voltage at the lowest temperature and below the tracker's maximum current.
    ''' </summary>
    Private Shared Sub PruefeStraenge(ByVal p_Kombinationen As Kombination.DataList, ByVal p_Module As Integer)
        Assert.NotNull(p_Kombinationen)
        Assert.NotEmpty(p_Kombinationen.getKombinationen())
        Dim l_Modul As TestPVModul = Modul()
        For Each l_Kombination In p_Kombinationen.getKombinationen()
            Assert.Equal(p_Module, l_Kombination.getAnzahlPVModule(True))
            For Each l_Verschaltung In l_Kombination.getVerschaltungen(False)
                Dim l_WR As IWechselrichter = l_Verschaltung.Wechselrichter
                For l_MPPT As Integer = 0 To l_WR.AnzahlMppTracker - 1
                    Dim l_Strings As Integer = l_Verschaltung.getAnzahlStraengeAnMPPT(l_MPPT)
                    If l_Strings = 0 Then Continue For
                    Dim l_ModuleProString As Integer = l_Verschaltung.getAnzahlModuleProStrangAnMPPT(l_MPPT)
                    Assert.True(l_Modul.getUmpp_V(70D, 1000D) * l_ModuleProString >= l_WR.UmppMin_V)
                    Assert.True(l_Modul.getUmpp_V(-10D, 1000D) * l_ModuleProString <= l_WR.UmppMax_V)
                    Assert.True(l_Modul.getUoc_V(-10D, 1000D) * l_ModuleProString <= l_WR.UdcMax_V)
                    Assert.True(l_Modul.getIMpp_A(70D, 1000D) * l_Strings <= l_WR.getIdcMax_A(l_MPPT))
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub EinDachEinTrackerWechselrichter()
        Dim l_Daecher As New List(Of DachInfo) From {Dach(0, 18, 30, 0)}
        Dim l_Ergebnis = ModHochskallieren.getKombinationen(Parameter(l_Daecher, Wechselrichter("WR-5000-1", 1, 5000D)))
        PruefeStraenge(l_Ergebnis, 18)
    End Sub

    <Fact>
    Public Sub ZweiDaecherZweiTrackerWechselrichter()
        Dim l_Daecher As New List(Of DachInfo) From {Dach(0, 16, 30, 0), Dach(1, 10, 15, -90)}
        Dim l_Ergebnis = ModHochskallieren.getKombinationen(Parameter(l_Daecher, Wechselrichter("WR-8000-2", 2, 8000D)))
        PruefeStraenge(l_Ergebnis, 26)
        ' Roofs with other tilt and azimuth go to their own trackers, so each tracker carries all modules of one roof.
        For Each l_Verschaltung In l_Ergebnis.getKombination(0).getVerschaltungen(False)
            Assert.NotEqual(l_Verschaltung.getDachVonMPPT(0), l_Verschaltung.getDachVonMPPT(1))
            Assert.Equal(l_Verschaltung.getAnzahlModuleAnMPPT(0), l_Daecher(l_Verschaltung.getDachVonMPPT(0)).AnzahlModule)
        Next
    End Sub

    Private Shared Function EinTracker(ByVal p_WR As TestWechselrichter, ByVal p_ModuleProString As Integer, ByVal p_Strings As Integer) As Verschaltung
        ' One terminal on roof 0, so the wiring is filed under the key "0".
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = p_WR, .PVModul = Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(1, 0, p_ModuleProString, p_Strings, 0, 0, 30, 0, Modul())
        Return l_Verschaltung
    End Function

    <Fact>
    Public Sub DachWirdAufEineZweiOderDreiVerschaltungenAufgeteilt()
        ' One wiring: 18 modules as 2 x 9 exactly or 1 x 9 twice; with room for two options both are offered.
        Dim l_X As TestWechselrichter = Wechselrichter("WR-X", 1, 5000D)
        Dim l_Eine As New VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltungThread(New List(Of DachInfo) From {Dach(0, 18, 30, 0)}, 4.6,
            New List(Of Verschaltung) From {EinTracker(l_X, 9, 2), EinTracker(l_X, 9, 1)}, 20.0, True, 2, New AuslegungCancel, Nothing)
        l_Eine.Berechne()
        Assert.Equal(2, l_Eine.Ergebnis().getKombinationen().Count)

        ' Two wirings: 9 + 9 on WR-X, or WR-X with WR-Z of another maker; both are offered, not X + X twice.
        ' (The test inverters compare alike, so WR-Z has another layout.)
        Dim l_Z As TestWechselrichter = Wechselrichter("WR-Z", 1, 2500D)
        l_Z.Hersteller = "Andere"
        Dim l_Zwei As New VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltungThread(New List(Of DachInfo) From {Dach(0, 18, 30, 0)}, 4.6,
            New List(Of Verschaltung) From {EinTracker(Wechselrichter("WR-X", 1, 2500D), 9, 1), EinTracker(l_Z, 3, 3)}, 5, 20.0, 1.0, 2, New AuslegungCancel, Nothing)
        l_Zwei.Berechne()
        Assert.Equal(2, l_Zwei.Ergebnis().getKombinationen().Count)

        ' Three wirings: 30 modules; 2 x 9 on WR-X (the best ratio) leaves 12, which only 6 + 6 on WR-Y fill.
        Dim l_Drei As New VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltungThread(New List(Of DachInfo) From {Dach(0, 30, 30, 0)}, 4.6,
            New List(Of Verschaltung) From {EinTracker(l_X, 9, 2), EinTracker(Wechselrichter("WR-Y", 1, 2000D), 6, 1)}, 5, 20.0, 0, 1.0, 50, New AuslegungCancel, Nothing)
        l_Drei.Berechne()
        Assert.Equal(30, l_Drei.Ergebnis().getKombination(0).getAnzahlPVModule(True))
    End Sub

    <Fact>
    Public Sub ModulanzahlOhnePassendenWechselrichterGibtKeineKombination()
        ' Three modules stay below the MPP window at any string length.
        Dim l_Daecher As New List(Of DachInfo) From {Dach(0, 3, 30, 0)}
        Dim l_Ergebnis = ModHochskallieren.getKombinationen(Parameter(l_Daecher, Wechselrichter("WR-5000-1", 1, 5000D)))
        Assert.True(l_Ergebnis Is Nothing OrElse l_Ergebnis.getKombinationen() Is Nothing OrElse l_Ergebnis.getKombinationen().Count = 0)
    End Sub

    <Fact>
    Public Sub DachOhneEigeneVerschaltungErhaeltKeineVerschaltungEinesAnderenDaches()
        ' 16 modules of 270 W on roof 2 stay below 80 % of the 6000 VA inverter; roof 1 (320 W) has its own wirings of 16 modules.
        Dim l_Modul2 As TestPVModul = Modul()
        l_Modul2.Artikelnummer = "PVM-270"
        l_Modul2.Pmpp_W = 270D
        Dim l_Daecher As New List(Of DachInfo) From {Dach(1, 20, 30, 180), Dach(2, 16, 20, 225)}
        l_Daecher(1).IPVModul = l_Modul2
        DirectCast(l_Daecher(0).IPVModul, TestPVModul).Pmpp_W = 320D
        Dim l_Ergebnis = ModHochskallieren.getKombinationen(Parameter(l_Daecher, Wechselrichter("WR-6000-1", 1, 6000D)))
        Assert.True(l_Ergebnis Is Nothing OrElse l_Ergebnis.getKombinationen() Is Nothing OrElse l_Ergebnis.getKombinationen().Count = 0)
    End Sub

    <Theory>
    <InlineData(Galnelio.Auslegung.Enum.AuslegungsVariante.Standard)>
    <InlineData(Galnelio.Auslegung.Enum.AuslegungsVariante.Tripower)>
    <InlineData(Galnelio.Auslegung.Enum.AuslegungsVariante.SputnikMTSerie)>
    Public Sub TechnischeGrenzenHaltenMaximaleEingangsspannungMitLeerlaufspannung(ByVal p_Variante As Galnelio.Auslegung.Enum.AuslegungsVariante)
        Dim l_WR As TestWechselrichter = Wechselrichter("WR-600", 2, 5000D)
        l_WR.UdcMax_V = 600D
        Dim l_Grenzen As New TechnischeGrenzen(Modul(), l_WR, 1000, -10, 70, 80, 120, True, False, p_Variante, -1, 1, -10, Nothing, Nothing)
        ' Uoc at -10 degC is 43.7 V: 600 V take 13 modules (the MPP voltage of 37.75 V would allow 15).
        Assert.Equal(13, l_Grenzen.maxAnzModuleProString(0))
        Assert.Equal(13, l_Grenzen.maxAnzModuleProString(1))
        ' Umpp at 70 degC is 25.75 V: 200 V need 8 modules.
        Assert.Equal(8, l_Grenzen.minAnzModuleProString(0))
    End Sub

    <Fact>
    Public Sub TechnischeGrenzenMitDcOptimierer()
        ' Three-phase: 16 to 50 optimizers per string, at most 11250 W a string, so 37 modules of 300 W.
        Dim l_Optimierer As New TestDCOptimierer With {.Artikelnummer = "DCO-350", .Eingangleistung_DC_Watt = 350, .Eingangspannung_Max_Volt = 60, .Eingangstrom_Max_Volt = 11,
            .DCO_pro_Strang_Min_3Phasig = 16, .DCO_pro_Strang_Max_3Phasig = 50, .Strangleistung_Max_3Phasig = 11250}
        ' 10 kVA takes 27 to 40 modules, 5 kVA 14 to 20: both reach the 16 optimizers of a string.
        For Each l_WR In {Wechselrichter("WR-10000", 2, 10000D), Wechselrichter("WR-5000", 2, 5000D)}
            For Each l_Tracker As TestMPPTracker In l_WR.ListMPPTracker
                l_Tracker.IdcMax_A = 22D
            Next
            Dim l_Grenzen As New TechnischeGrenzen(Modul(), l_WR, 1000, -10, 70, 80, 120, True, False, Galnelio.Auslegung.Enum.AuslegungsVariante.SolarEdgeStandard, -1, 1, -10,
                New List(Of IDCOptimierer) From {l_Optimierer}, Nothing)
            Assert.Equal(16, l_Grenzen.minAnzModuleProString(0))
            ' A string of 37 modules carries 11250 W / (37 x 32.5 V) = 9.36 A: 44 A take 4.7 strings, so 4.
            Assert.Equal(4, l_Grenzen.maxAnzStrings)
        Next
    End Sub

    <Fact>
    Public Sub LeistungsverhaeltnisDerKombinationIstPvLeistungUeberAcBezugsleistung()
        ' Two strings of 9 x 300 W on a 5000 VA inverter: 5400 W over 5000 VA give 108 %, as the wiring's own ratio.
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = Wechselrichter("WR-5000-1", 1, 5000D), .PVModul = Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 9, 1, 0, 0, 30, 0, Modul())
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 1, 9, 1, 0, 0, 30, 0, Modul())
        Dim l_Kombination As New Kombination.Data
        l_Kombination.addVerschaltung(l_Verschaltung, 1)
        Assert.Equal(108.0, l_Kombination.getLeistungsverhaeltnis_prozent(False, True), 6)
    End Sub

    <Fact>
    Public Sub VerschaltungEinerGruppeIstDieMitModulenAufDieserInternenVerschaltung()
        ' Roof 0 and roof 1 each have their own wiring; group 1 is the second one.
        Dim l_WR As TestWechselrichter = Wechselrichter("WR-X", 1, 5000D)
        Dim l_Dach0 As Verschaltung = EinTracker(l_WR, 9, 2), l_Dach1 As Verschaltung = EinTracker(l_WR, 9, 2)
        l_Dach1.ArrAnschlussklemmen.setAnschlussklemme(1, 0, -1, -1, -1, 1)
        Dim l_Kombination As New Kombination.Data
        l_Kombination.addVerschaltung(l_Dach0, 1)
        l_Kombination.addVerschaltung(l_Dach1, 1)
        Assert.Same(l_Dach1, l_Kombination.getErsteVerschaltungVonDerGruppe(1))
        ' Setting group 0's wiring leaves roof 1's wiring in place.
        Dim l_Neu As Verschaltung = EinTracker(l_WR, 8, 2)
        l_Kombination.setVerschaltungDerSelbenGruppe(0, l_Neu)
        Assert.Equal({l_Neu, l_Dach1}, l_Kombination.getVerschaltungen())
    End Sub

    <Fact>
    Public Sub KlemmenOhneZubehoerBelegenJeStrangEineKlemmeDesTrackers()
        Dim l_WR As TestWechselrichter = Wechselrichter("WR-8000-2", 2, 8000D)
        Dim l_Moeglich As New Verschaltung With {.Wechselrichter = l_WR, .PVModul = Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        ' The technically possible wiring holds one entry per tracker: 2 strings of 16 and 1 string of 10.
        l_Moeglich.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 16, 2, 0, 0, 30, 0, Modul())
        l_Moeglich.ArrAnschlussklemmen.setAnschlussklemme(2, 1, 10, 1, 1, 1, 15, -90, Modul())
        Dim l_Liste As List(Of Verschaltung) = Nothing
        Call New Galnelio.Auslegung.Module.Zubehoer().SetzeKlemmenOhneZubehoer(l_Liste, l_Moeglich, Galnelio.Auslegung.Enum.AuslegungsVariante.Standard, New AuslegungCancel)
        Assert.Equal(1, l_Liste.Count)
        Dim l_Klemmen = l_Liste(0).ArrAnschlussklemmen
        Assert.Equal({1, 1, 1, 0}, l_Klemmen.getAnschlussklemmen().Select(Function(k) k.AnzahlStrings).ToArray())
        Assert.Equal({0, 0, 1, 1}, l_Klemmen.getAnschlussklemmen().Select(Function(k) k.MPPT).ToArray())
        Assert.Equal(2, l_Liste(0).getAnzahlStraengeAnMPPT(0))
        Assert.Equal(10, l_Liste(0).getAnzahlModuleAnMPPT(1))
    End Sub

    Private Class Abgebrochen
        Inherits AuslegungCancel
        Public Overrides Function Cancel() As Boolean
            Return True
        End Function
    End Class

    <Fact>
    Public Sub AbbruchVorDenGrenzenEndetMehrTrackerSucheOhneFehler()
        ' Cancelled before the limits are built: the search on a two-tracker inverter ends with no wirings.
        Dim l_Thread As New TechnischMoeglicheVerschaltungThread(New List(Of DachInfo) From {Dach(0, 16, 30, 0)}, Wechselrichter("WR-8000-2", 2, 8000D),
            1000, -10, 70, 80, 120, True, New Abgebrochen, False, Nothing, Nothing, -1, 1, -10, Nothing, Nothing, Nothing, Nothing, Nothing)
        l_Thread.Berechne()
        Assert.Empty(l_Thread.Ergebnis)
    End Sub

    <Fact>
    Public Sub OptimiererWirdAmModulDerKlemmeGeprueft()
        ' The wiring's own module (400 W) is too strong for the 350 W optimizer; its terminal holds the 300 W module.
        Dim l_Stark As TestPVModul = Modul()
        l_Stark.Pmpp_W = 400D
        Dim l_Moeglich As New Verschaltung With {.Wechselrichter = Wechselrichter("WR-5000-1", 1, 5000D), .PVModul = l_Stark, .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Moeglich.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 1, 1, 0, 0, 30, 0, Modul())
        Dim l_Optimierer As New TestDCOptimierer With {.Artikelnummer = "DCO-350", .Eingangleistung_DC_Watt = 350, .Ausgangsstrom_Max_Ampere = 15,
            .DCO_pro_Strang_Min_3Phasig = 1, .DCO_pro_Strang_Max_3Phasig = 50}
        Dim l_Liste As List(Of Verschaltung) = Nothing
        Call New Galnelio.Auslegung.Module.Zubehoer().SetzeKlemmenSolarEdge(l_Liste, l_Moeglich, Galnelio.Auslegung.Enum.AuslegungsVariante.SolarEdgeStandard,
            New UebergabeParameter_getVerschaltungen With {.m_listeVonDCOptmierer = New List(Of IDCOptimierer) From {l_Optimierer}}, New AuslegungCancel)
        Assert.Equal("DCO-350", l_Liste.Single().DCOptimierer.Optimierer.Artikelnummer)
    End Sub

    <Fact>
    Public Sub KeineOptimiererWennEinStrangUnterDerMindestanzahlLiegt()
        ' 16 to 50 optimizers a string: the first string of 10 modules is too short, the second of 20 fits.
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = Wechselrichter("WR-10000", 1, 10000D), .PVModul = Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 10, 1, 0, 0, 30, 0, Modul())
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 1, 20, 1, 0, 0, 30, 0, Modul())
        Assert.Equal(0, l_Verschaltung.getAnzahlOptimizer(-10D, New TestDCOptimierer With {.DCO_pro_Strang_Min_3Phasig = 16, .DCO_pro_Strang_Max_3Phasig = 50}))
    End Sub

    <Fact>
    Public Sub KombinationslisteFuelltDieKlemmenJederVerschaltungAuf()
        Dim l_Parameter = Parameter(New List(Of DachInfo) From {Dach(0, 18, 30, 0)}, Wechselrichter("WR-5000-1", 1, 5000D))
        l_Parameter.m_schreibeDebugstringKombinatonen = True
        l_Parameter.m_DebugstringKombinatonen = New Text.StringBuilder
        ModHochskallieren.getKombinationen(l_Parameter)
        ' Two terminal lines, then one blank line more than the largest terminal count (2) has, then the ratio.
        Dim l_Zeilen As List(Of String) = l_Parameter.m_DebugstringKombinatonen.ToString().Split({vbNewLine}, StringSplitOptions.None).ToList()
        Dim l_Klemmen As Integer = l_Zeilen.FindIndex(Function(z) z.Contains("Leverh")) - l_Zeilen.FindIndex(Function(z) z.StartsWith("getModuleAufMPP")) - 1
        Assert.Equal(3, l_Klemmen)
    End Sub

    <Fact>
    Public Sub PhasenschieflastUebergehtVerschaltungOhneWechselrichter()
        ' A 4600 VA single-phase inverter loads one phase alone; the wiring without an inverter loads none.
        Dim l_WR As TestWechselrichter = Wechselrichter("WR-4600-1", 1, 4600D)
        l_WR.AnzahlEinspeisePhasen = 1
        Dim l_Kombination As New Kombination.Data
        l_Kombination.addVerschaltung(EinTracker(l_WR, 9, 2), 1)
        l_Kombination.addVerschaltung(New Verschaltung, 1)
        Assert.Equal(4600.0, l_Kombination.getPhasenschieflast_W())
    End Sub

    <Fact>
    Public Sub OptimiererZaehlenNurTrackerMitModulen()
        ' Tracker 1 carries no module: the one string of 20 modules on tracker 0 takes 20 optimizers.
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = Wechselrichter("WR-8000-2", 2, 8000D), .PVModul = Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 20, 1, 0, 0, 30, 0, Modul())
        Assert.Equal(20, l_Verschaltung.getAnzahlOptimizer(-10D, New TestDCOptimierer With {.DCO_pro_Strang_Min_3Phasig = 16, .DCO_pro_Strang_Max_3Phasig = 50}))
    End Sub

    <Fact>
    Public Sub StufenMitVerschiedenerAnzahlOderLeitungSindNichtGleich()
        Assert.False(New Stufe.Reduzierer With {.Anzahl = 1} = New Stufe.Reduzierer With {.Anzahl = 2})
        Dim l_Zwei As New Stufe.Strangkoppelleitung.DataList(New List(Of Stufe.Strangkoppelleitung.Data) From {New Stufe.Strangkoppelleitung.Data With {.AnzahlKnoten = 2}})
        Dim l_Drei As New Stufe.Strangkoppelleitung.DataList(New List(Of Stufe.Strangkoppelleitung.Data) From {New Stufe.Strangkoppelleitung.Data With {.AnzahlKnoten = 3}})
        Assert.False(Stufe.Strangkoppelleitung.DataList.Equals(l_Zwei, l_Drei))
    End Sub

    <Fact>
    Public Sub AdapterMitUnbekanntemElementMitInhaltMeldetDenLesefehler()
        ' A file from a newer program with an element the adapter does not know, holding a child element.
        Dim l_Reader As Xml.XmlReader = Xml.XmlReader.Create(New IO.StringReader("<Adapter><Base><Anzahl>2</Anzahl></Base><Neu><Teil /></Neu></Adapter>"))
        l_Reader.MoveToContent()
        Assert.Throws(Of Xml.XmlException)(Sub() Call New Stufe.Adapter().ReadXml(l_Reader))
    End Sub

End Class
