Public Class AkkuTests

    <Fact>
    Public Sub Speicher_VerschiebtUeberschussInDieNacht()
        ' Zwei Tage stündlich: mittags 4 kW PV, Last konstant 500 W.
        Dim pv As New List(Of Double), last As New List(Of Double)
        For t As Integer = 0 To 47
            Dim stunde As Integer = t Mod 24
            pv.Add(If(stunde >= 10 AndAlso stunde < 14, 4000.0, 0.0))
            last.Add(500.0)
        Next
        Dim profil As New Lastprofil.Lastprofil_Data
        profil.setLastgang_W(VerbraucherArt.Gebaeude, last)
        ' 5 kWh, davon 4,5 kWh nutzbar, je 95 % Wirkungsgrad, 2 kW Lade- und Entladeleistung.
        Dim daten As New AkkuTechnischeDaten(0.95, 0.95, 2000, 2000, 500, 5000, 0, 0, 0, False, True, 0, 0)
        Dim sim As New AkkuSimulation(pv, profil, daten, 1.0, "A1", 0, False)
        sim.Simuliere()
        Dim e As AkkuSimulationErgebnis = sim.GetErgebnis

        ' Ohne Speicher: 4 h x 500 W direkt von 24 h Last; mit Speicher deutlich mehr.
        Assert.Equal(4.0 / 24.0, e.GetAutarkieGradOhnePVSpeicher(VerbraucherArt.Gebaeude), 6)
        Assert.True(e.GetAutarkieGrad(VerbraucherArt.Gebaeude) > 0.45)
        Assert.Equal(0.0, e.GetAutarkieGrad(VerbraucherArt.Sonstige))
        ' Energiebilanz: PV = vor Ort + Einspeisung + Speicherverluste + Zuwachs im Speicher.
        Dim bilanz As Double = pv.Sum() - e.getDirektVerbrauch_W(VerbraucherArt.Gebaeude).Sum() - e.LeistungEingespeisstNetz_W.Sum() - e.SpeicherVerluste_W.Sum()
        Assert.InRange(bilanz, 0.0, 4500.0)
        ' Je Tag 14 kWh Überschuss: 4,5 kWh / 0,95 lassen sich laden, 15 kWh nicht.
        Assert.True(e.PVSpeicherKleinGenugFuerMaxLadbareEnergie(4500 / 0.95))
        Assert.False(e.PVSpeicherKleinGenugFuerMaxLadbareEnergie(15000))
        Assert.Equal(2, e.TeilZyclen)
    End Sub

    <Fact>
    Public Sub NormVorgaben_KabelUndSpannungsfall()
        Dim kupfer = Galnelio.Typ.Kabelmaterial.KUPFER, rohr = Galnelio.Typ.KabelVerlegeart.AUFPUTZIMROHRODERKANAL
        Assert.Equal(21D, NormVorgaben.getStrombelastbarkeit_A(kupfer, rohr, 2.5D))
        ' Zwischen zwei Stufen gilt die kleinere; Aluminium trägt weniger.
        Assert.Equal(21D, NormVorgaben.getStrombelastbarkeit_A(kupfer, rohr, 3D))
        Assert.True(NormVorgaben.getStrombelastbarkeit_A(Galnelio.Typ.Kabelmaterial.ALUMINIUM, rohr, 16D) < 68D)
        Assert.Equal(0.5D, NormVorgaben.getMaximaleSpannungsabfall_prozent(30000D))
        Assert.Equal(1D, NormVorgaben.getMaximaleSpannungsabfall_prozent(150000D))
    End Sub

End Class
