Imports Galnelio.Auslegung
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Public Class NachverschaltungTests

    <Fact>
    Public Sub NachverschalteterWechselrichterErhaeltKlemmenUndModulverteiler()
        ' As omron.ergebnis's VerschalteNach: tracker i of the edited inverter becomes terminal entry i, its roof on the terminal.
        Dim l_WR As TestWechselrichter = AuslegungTests.Wechselrichter("WR-8000-2", 2, 8000D)
        ' The principle wiring has two terminal entries: entry 0 with two strings of 16 on tracker
        ' 0 and roof 0, entry 1 with one string of 10 on tracker 1, roof 1, tilt 15 and
        ' orientation -90.
        Dim l_Prinzip As New Verschaltung With {.Wechselrichter = l_WR, .ArrAnschlussklemmen = New Anschlussklemme.DataList}
        l_Prinzip.ArrAnschlussklemmen.setAnschlussklemme(l_WR.getAnzahlAnschlussklemmen(), 0, 16, 2, 0, 0, 30, 0, AuslegungTests.Modul())
        l_Prinzip.ArrAnschlussklemmen.setAnschlussklemme(l_WR.getAnzahlAnschlussklemmen(), 1, 10, 1, 1, 1, 15, -90, AuslegungTests.Modul())
        Dim l_Parameter As New UebergabeParameter_getVerschaltungen With {.m_ModulverteilerBevorzugen = True, .m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = True,
            .m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1, .m_Wechselrichter = New List(Of Galnelio.Interface.Elektrik.IWechselrichter) From {l_WR}}
        Dim l_Neu As Verschaltung = Galnelio.Auslegung.Module.VerschaltungNeuBerechnen.getVerschaltungenMitZubehoer(l_Prinzip, Nothing, Nothing, Nothing, Nothing, -1, True, 0.0, 0.0, True,
            New Dictionary(Of String, Integer) From {{"WR-8000-2", 1}}, Nothing, l_Parameter, Nothing)

        ' Tracker 0's two strings end up one each on terminals 0 and 1, tracker 1's string on
        ' terminal 2, and the fourth terminal stays empty.
        Assert.Equal({1, 1, 1, 0}, l_Neu.ArrAnschlussklemmen.getAnschlussklemmen().Select(Function(k) k.AnzahlStrings).ToArray())
        Assert.True(l_Neu.ModulverteilerBenoetigt)
        ' Queried per tracker: tracker 0 keeps its two strings of 16 and tracker 1 keeps roof
        ' index 1.
        Assert.Equal(2, l_Neu.getAnzahlStraengeAnMPPT(0))
        Assert.Equal(16, l_Neu.getAnzahlModuleProStrangAnMPPT(0))
        Assert.Equal(1, l_Neu.getDachVonMPPT(1))
        ' 42 modules of 300 W on 8000 VA.
        Assert.Equal(157.5, l_Neu.getLeistungsverhaeltnis_prozent(True, True, 1.0), 1)
    End Sub

End Class
