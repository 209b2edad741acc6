Imports System.IO
Imports System.Xml
Imports Galnelio.Auslegung
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.Lastprofil
Imports Galnelio.Interface.Elektrik

Public Class BibliotheksaufrufeTests

    ''' <summary>
    ''' Builds a test inverter through the shared factory, passing 1 as second argument, and then
    ''' overwrites only the feed-in phase count, so the connection-plan tests can combine one-, two-
    ''' and three-phase devices.
    ''' </summary>
    Private Shared Function WR(ByVal p_Artikelnummer As String, ByVal p_PacNenn_VA As Decimal, ByVal p_Phasen As Integer) As TestWechselrichter
        Dim l_WR As TestWechselrichter = AuslegungTests.Wechselrichter(p_Artikelnummer, 1, p_PacNenn_VA)
        ' Set after creation, so whatever phase count the factory chose is replaced.
        l_WR.AnzahlEinspeisePhasen = p_Phasen
        Return l_WR
    End Function

    <Fact>
    Public Sub AnschlussplanLegtZweiphasigeWechselrichterAufZweiPhasen()
        Dim l_Plan As New ACAnschlussPlan.Data
        ' No AnPhase flag is set on either inverter, so the phase assignment checked below comes
        ' from erstelleAnschlussplan alone; both use sub-board key -1, the key later passed to
        ' getMaximaleWRsicherunginUV.
        l_Plan.addACAnschlussPlanWechselrichterItem(New ACAnschlussPlan.ItemWechselrichter With {.Wechselrichter = WR("WR-3000-2P", 3000D, 2), .Unterverteilung = -1})
        l_Plan.addACAnschlussPlanWechselrichterItem(New ACAnschlussPlan.ItemWechselrichter With {.Wechselrichter = WR("WR-1500-1P", 1500D, 1), .Unterverteilung = -1})
        ' 4500 VA stay below the 4600 VA unbalance limit: the two-phase inverter takes two phases, the other the third.
        l_Plan.erstelleAnschlussplan(4600)
        ' The two-phase 3000 VA device gives 1500 W to each of its two phases and the 1500 VA
        ' device fills the third, so every phase carries 1500 W.
        Assert.Equal({1500.0, 1500.0, 1500.0}, {l_Plan.getLeistungVonPhaseEins_W(), l_Plan.getLeistungVonPhaseZwei_W(), l_Plan.getLeistungVonPhaseDrei_W()})
        ' The unbalance is zero because all three phase loads are equal.
        Assert.Equal(0.0, l_Plan.getSchieflastVonAllenPhasen_W())
        ' 6.5 A per phase: 10 A inverter fuses, 16 A main fuse selective to them; 10 m copper needs 2.5 mm2 for 0.5 % drop.
        Assert.Equal(10.0, l_Plan.getMaximaleWRsicherunginUV(-1))
        Assert.Equal(16.0, l_Plan.getHauptACSicherungVorZaeler())
        Assert.Equal(2.5, l_Plan.getMinimalerQueschnittACWechselrichter_mm2(1))

        Dim l_Text As New StringWriter
        Using l_Writer As XmlWriter = XmlWriter.Create(l_Text)
            ' WriteXml writes only the plan's content, so the test opens and closes the enclosing
            ' element itself, as IXmlSerializable callers do.
            l_Writer.WriteStartElement("ACAnschlussplan")
            l_Plan.WriteXml(l_Writer)
            l_Writer.WriteEndElement()
        End Using
        Dim l_Gelesen As New ACAnschlussPlan.Data
        Using l_Reader As XmlReader = XmlReader.Create(New StringReader(l_Text.ToString()))
            ' MoveToContent skips the XML declaration and leaves the reader on the ACAnschlussplan
            ' element, where ReadXml starts.
            l_Reader.MoveToContent()
            l_Gelesen.ReadXml(l_Reader)
        End Using
        ' Compares each inverter's phase flags in order, so the round trip must keep the
        ' assignment erstelleAnschlussplan produced; xUnit compares the nested arrays element by
        ' element.
        Assert.Equal(l_Plan.m_arrACAnschlussplanWechselrichterItem.Select(Function(w) {w.AnPhase1, w.AnPhase2, w.AnPhase3}),
                     l_Gelesen.m_arrACAnschlussplanWechselrichterItem.Select(Function(w) {w.AnPhase1, w.AnPhase2, w.AnPhase3}))
    End Sub

    <Fact>
    Public Sub HauptsicherungIstSelektivZurUnterverteilung()
        Dim l_Plan As New ACAnschlussPlan.Data
        For i As Integer = 1 To 3
            ' AnPhase1 is preset and erstelleAnschlussplan is never called, so the fuse getters
            ' work from the stored flags: all three 3000 VA devices sit on the same phase of
            ' sub-board 0.
            l_Plan.addACAnschlussPlanWechselrichterItem(New ACAnschlussPlan.ItemWechselrichter With {.Wechselrichter = WR("WR-3000-1P-" & i, 3000D, 1), .Unterverteilung = 0, .AnPhase1 = True})
        Next
        ' 3 x 16 A on L1 of sub-board 0: its main fuse is 50 A, and the fuse before the meter is selective to it.
        Assert.Equal(50.0, l_Plan.getMaxHauptSicherungInUVS())
        Assert.Equal(80.0, l_Plan.getHauptACSicherungVorZaeler())
    End Sub

    ''' <summary>
    ''' Returns 24 values per day, with hours 6 to 17 of each day counting as day. Example:
    ''' Tagesgang(3, 800, 0) has 72 values; index 30 is hour 6 of day two and holds 800, while index
    ''' 42 is hour 18 and holds 0.
    ''' </summary>
    Private Shared Function Tagesgang(ByVal p_Tage As Integer, ByVal p_Tag_W As Double, ByVal p_Nacht_W As Double) As List(Of Double)
        ' Hourly values: day from 6 to 18 h.
        Return Enumerable.Range(0, 24 * p_Tage).Select(Function(h) If(h Mod 24 >= 6 AndAlso h Mod 24 < 18, p_Tag_W, p_Nacht_W)).ToList()
    End Function

    <Fact>
    Public Sub AkkuauswahlNimmtDenBestenSpeicherDerLeerUndVollWird()
        Dim l_Last As New Lastprofil_Data
        ' Day and night values are both 500 W, so the load is flat over all 72 hours.
        l_Last.setLastgang_W(VerbraucherArt.Sonstige, Tagesgang(3, 500, 500))
        ' The night needs 6 kWh: 4 and 5 kWh batteries run empty, 10 kWh never does and is too large, also when listed first.
        Dim l_Akkus As New List(Of IPvSpeicher) From {New TestSpeicher With {.Artikelnummer = "AKKU-10", .Kapatzitaet_Wh = 10000},
            New TestSpeicher With {.Artikelnummer = "AKKU-4", .Kapatzitaet_Wh = 4000}, New TestSpeicher With {.Artikelnummer = "AKKU-5", .Kapatzitaet_Wh = 5000}}
        Dim l_Kombination As New Kombination.Data
        l_Kombination.addVerschaltung(New Verschaltung With {.Wechselrichter = WR("WR-5000", 5000D, 3), .PVModul = AuslegungTests.Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}, 1)
        ' Generation is 3000 W in the 12 day hours and zero at night, so each day's surplus over
        ' the 500 W load is 2500 W for 12 hours, 30 kWh, more than any offered battery holds.
        Dim l_Akku As New Kombination.BerechneAkku(l_Kombination, Tagesgang(3, 3000, 0), l_Akkus, 60, l_Last, 0, 0, False, 0, False)
        l_Akku.Berechne()

        Dim l_Ergebnis As Kombination.Data = l_Akku.GetErgebnisAutakieGrad(VerbraucherArt.Sonstige)
        Assert.Equal("AKKU-5", l_Ergebnis.PVSpeicher.Artikelnummer)
        ' The chosen result's absolute autarky must exceed that of the simulation at index 1 of
        ' the simulation list by at least 0.01 and must not exceed 1.0.
        Assert.InRange(l_Ergebnis.AutakieGrad_Absolut, l_Akku.GetErgebnisListeAkkuSimulation()(1).GetErgebnis.GetAutarkieGrad(VerbraucherArt.Sonstige) + 0.01, 1.0)
        ' The full result list keeps the input order of the batteries, not the ranking, which is
        ' why the 10 kWh battery comes first.
        Assert.Equal({"AKKU-10", "AKKU-4", "AKKU-5"}, l_Akku.GetErgebnisListe(VerbraucherArt.Sonstige).Select(Function(k) k.PVSpeicher.Artikelnummer))
    End Sub

    <Fact>
    Public Sub DachflaechenabschaetzungFindetModulanzahlZumAutarkieziel()
        Dim l_Modul As TestPVModul = AuslegungTests.Modul()
        ' Set explicitly because the test module's calcETA_absolut returns this value unchanged
        ' for every temperature and irradiance.
        l_Modul.ETA_STC_absolut = 0.18D
        Dim l_Daecher As New List(Of MehrereDaecher.UebergabeParameter.DachInfo) From {
            New MehrereDaecher.UebergabeParameter.DachInfo With {.DachID = 0, .AnzahlModule = 12, .Neigung = 30, .Ausrichtung = 0, .IPVModul = l_Modul}}
        Dim l_Last As New Lastprofil_Data
        l_Last.setLastgang_W(VerbraucherArt.Gebaeude, Tagesgang(3, 500, 500))
        ' Weather and temperature are keyed by the string "30/0", matching the roof's tilt and
        ' orientation; the weather series is 800 by day and 0 at night.
        Dim l_Wetter As New Dictionary(Of String, List(Of Double)) From {{"30/0", Tagesgang(3, 800, 0)}}
        ' A constant 25 degC is the reference temperature of the test module's linear
        ' coefficients, so no temperature correction enters the module values.
        Dim l_Temperatur As New Dictionary(Of String, List(Of Double)) From {{"30/0", Tagesgang(3, 25, 25)}}
        Dim l_Akkus As New List(Of IPvSpeicher) From {New TestSpeicher With {.Artikelnummer = "AKKU-5", .Kapatzitaet_Wh = 5000}}
        Dim l_Abschaetzung As New Kombination.AbschaetzungDachFlaeche(l_Akkus, l_Daecher, l_Last, l_Wetter, l_Temperatur, 60, 0, 0.7, False, 0, False)
        l_Abschaetzung.Berechne()

        Dim l_Ergebnis As Kombination.AbschaetzungDachFlaecheErgebnis = l_Abschaetzung.GetErgebnis()
        ' Below 7 modules the day surplus never fills the battery; from there on the battery caps the autarky, so the
        ' first fitting count is kept.
        Assert.Equal(7, l_Ergebnis.ModulVerteilung.Single().AnzahlModule)
        Assert.Equal("AKKU-5", l_Ergebnis.GewaehlteAkkus.Single().Artikelnummer)
        Assert.InRange(l_Ergebnis.AutarkieGrad, 0.8, 0.9)
    End Sub

    <Fact>
    Public Sub SpannungspruefungMeldetZuHoheMppSpannungUndStrom()
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = AuslegungTests.Wechselrichter("WR-8000-2", 2, 8000D), .PVModul = AuslegungTests.Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        ' Tracker 0: 16 modules in 3 strings (29.4 A over 20 A); tracker 1: 22 modules in one string (830.5 V at -10 degC over 800 V).
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(4, 0, 16, 2, 0, 0, 30, 0, AuslegungTests.Modul())
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(4, 1, 16, 1, 0, 0, 30, 0, AuslegungTests.Modul())
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(4, 2, 22, 1, 1, 0, 30, 0, AuslegungTests.Modul())
        ' Each result list holds one entry per MPP tracker, index 0 and 1, as the two-element
        ' expectations below show.
        Dim l_Ergebnis = VerschaltungBerechnung.Controller.berechne(New VerschaltungBerechnung.Parameter With {.Verschaltung = l_Verschaltung})

        ' Maps a check list to one flag per tracker, True where that tracker's status is FEHLER.
        Dim l_Fehler = Function(l As List(Of VerschaltungBerechnung.Data)) l.Select(Function(d) d.Status = VerschaltungBerechnung.Status.FEHLER).ToArray()
        Assert.Equal({False, False}, l_Fehler(l_Ergebnis.MPPSpannungBeiTemp1))
        Assert.Equal({False, True}, l_Fehler(l_Ergebnis.MPPSpannungBeiTemp3))
        Assert.Equal({False, False}, l_Fehler(l_Ergebnis.LeerlaufSpannung))
        Assert.Equal({True, False}, l_Fehler(l_Ergebnis.Strom))
        ' 412 V across the 16 modules of a tracker 0 string is 25.75 V per module; the 3 is the
        ' number of decimal places compared.
        Assert.Equal(412.0, l_Ergebnis.MPPSpannungBeiTemp1(0).Wert, 3)
        ' Tracker 1's 22 modules give 961.4 V open-circuit, about 43.7 V each, and this check
        ' still reports no error.
        Assert.Equal(961.4, l_Ergebnis.LeerlaufSpannung(1).Wert, 3)
        ' Each tracker's current is checked against its own limit: tracker 1's string of 9.8 A over 8 A.
        DirectCast(l_Verschaltung.Wechselrichter.ListMPPTracker(1), TestMPPTracker).IdcMax_A = 8D
        Assert.Equal({True, True}, l_Fehler(VerschaltungBerechnung.Controller.berechne(New VerschaltungBerechnung.Parameter With {.Verschaltung = l_Verschaltung}).Strom))
    End Sub

    ''' <summary>
    ''' Builds the parameters for one roof at tilt 30 and orientation 0, a temperature range of -10
    ''' to 70 and a power ratio window of 80 to 120 percent; ToDictionary throws on duplicate
    ''' article numbers, so each inverter passed needs its own number.
    ''' </summary>
    Private Shared Function EinDach(ByVal p_Module As Integer, ByVal ParamArray p_WR() As IWechselrichter) As UebergabeParameter.UebergabeParameter_getKombinationen
        Return New UebergabeParameter.UebergabeParameter_getKombinationen With {
            .m_PVModul = AuslegungTests.Modul(), .m_Wechselrichter = p_WR.ToList(), .m_anz = p_Module, .m_Neigung = 30, .m_Ausrichtung = 0,
            .m_minTemperatur_grad = -10, .m_maxTemperatur_grad = 70, .m_minLeistungsverhaeltinss_prozent = 80, .m_maxLeistungsverhaeltinss_prozent = 120,
            .m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = True, .m_ModulverteilerBevorzugen = True, .m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1,
            .m_AbWievielStringsProASKModulverteilerNotwendig = p_WR.ToDictionary(Function(w) w.Artikelnummer, Function(w) 1)}
    End Function

    <Fact>
    Public Sub EinDachAuslegungSkaliertWechselrichterAufModulanzahl()
        ' One inverter with one tracker and one with two (whose per-tracker module counts are joined and split again).
        Dim l_WR As TestWechselrichter = AuslegungTests.Wechselrichter("WR-5000-1", 1, 5000D)
        Dim l_Ergebnis As Kombination.DataList = Galnelio.Auslegung.Module.ModHochskallieren.getKombinationen(EinDach(36, l_WR, AuslegungTests.Wechselrichter("WR-5000-2", 2, 5000D)))

        ' Checked first so the loop below cannot pass by running zero times.
        Assert.NotEmpty(l_Ergebnis.getKombinationen())
        ' 36 modules of 300 W on 5000 VA inverters within 80 to 120 %: two inverters.
        For Each l_Kombination In l_Ergebnis.getKombinationen()
            Assert.Equal(36, l_Kombination.getAnzahlPVModule(True))
            Assert.Equal(2, l_Kombination.getAnzahlWechselrichter())
        Next
    End Sub

    <Fact>
    Public Sub EinDachAuslegungTripowerMitEinemStrangAmErstenTracker()
        ' The first tracker takes one string only: the even splits of two strings that it can't take are left out.
        Dim l_TP As TestWechselrichter = AuslegungTests.Wechselrichter("WR-5000-TP", 2, 5000D)
        ' The cast reaches the writable IdcMax_A of the test tracker; 12 A is the limit that
        ' restricts tracker 0 to one string.
        DirectCast(l_TP.ListMPPTracker(0), TestMPPTracker).IdcMax_A = 12D
        Dim l_Parameter = EinDach(18, l_TP)
        ' The design variant is looked up by article number through the nested
        ' Uebergabe_getVerschaltungen parameters, so the key must equal the inverter's
        ' Artikelnummer.
        l_Parameter.Uebergabe_getVerschaltungen.m_AuselgungsVariante = New Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante) From {{"WR-5000-TP", Galnelio.Auslegung.Enum.AuslegungsVariante.Tripower}}
        ' Only checks that some combination remains once the splits tracker 0 cannot take are
        ' removed.
        Assert.NotEmpty(Galnelio.Auslegung.Module.ModHochskallieren.getKombinationen(l_Parameter).getKombinationen())
    End Sub

End Class
