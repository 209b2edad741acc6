''' <summary>
''' Tests the static PVModul functions for MPP voltage and current, open-circuit voltage and module
''' temperature. It also tests the inverter efficiency taken from WechselrichterKurvenListe curves
''' or, without curves, from two efficiency figures. The Umpp helper fixes a 60-cell mono module
''' with its datasheet values and constants, so each call varies only temperature and irradiance.
''' </summary>
Public Class PVModulTests

    Private Shared Function Umpp(p_T As Decimal, p_G As Decimal) As Decimal
        Return PVModul.getUmpp_V(p_T, p_G, Celltechnology.mono, 60, 38D, 31D, 8.9D, 8.4D, 0.004D, -0.14D,
                                 10000D, 1.8E-19D, 1.6022E-19D, 298.15D, 273.15D, 25D, 1000D, 1.38E-23D)
    End Function

    <Fact>
    Public Sub Modell_TemperaturUndEinstrahlung()
        ' Bei STC genau die Datenblattwerte.
        Assert.Equal(31D, Math.Round(Umpp(25D, 1000D), 6))
        Assert.Equal(8.4D, PVModul.getIMpp_A(25D, 1000D, 0.004D, 8.4D, 25D, 1000D))
        ' Wärmer: kleinere Spannung (TK), weniger Licht: etwas kleinere Spannung, halber Strom.
        Assert.Equal(31D - 0.14D * 35D, Math.Round(Umpp(60D, 1000D), 6))
        Assert.InRange(Umpp(25D, 200D), 27D, 30.99D)
        ' Current scales linearly with irradiance: 8.4 A·500/1000 = 4.2 A.
        Assert.Equal(4.2D, PVModul.getIMpp_A(25D, 500D, 0.004D, 8.4D, 25D, 1000D))
        ' Uoc ohne eigenen TK: relativ wie TK_Umpp.
        Dim uocKalt As Decimal = PVModul.getUoc_V(-10D, 1000D, Celltechnology.mono, 60, 38D, 31D, 8.9D, 8.4D, 0.004D, -0.14D, 0D,
                                                  10000D, 1.8E-19D, 1.6022E-19D, 298.15D, 273.15D, 25D, 1000D, 1.38E-23D)
        ' The temperature coefficient of Umpp, taken relative as −0.14/31 per K, is applied to
        ' Uoc: 38 + 35·0.14/31·38 ≈ 44.006 V.
        Assert.Equal(Math.Round(38D + 35D * 0.14D / 31D * 38D, 4), Math.Round(uocKalt, 4))
        ' Modultemperatur: gebäudeintegriert wärmer als freistehend, ohne Licht = Umgebung.
        Assert.True(PVModul.GetModulTemperatur(800, 20, generatroInstallation.Gebaeude, 1000) > PVModul.GetModulTemperatur(800, 20, generatroInstallation.Installation1, 1000) + 20)
        Assert.Equal(20.0, PVModul.GetModulTemperatur(0, 20, generatroInstallation.Installation1, 1000))
    End Sub

    <Fact>
    Public Sub Wirkungsgrad_KurvenUndVerlustmodell()
        Dim kurven As New Galnelio.Data.WechselrichterKurvenListe
        ' The parser turns absolute values into percent, so 10 % load gives 90 or 92 % and 50 %
        ' gives 96 or 98 %. String.Format and the parser both use the current culture, so the
        ' decimal separator matches.
        kurven.Add({String.Format("{0};{1}|{2};{3}|{4}", 300, 0.1, 0.9, 0.5, 0.96), String.Format("{0};{1}|{2};{3}|{4}", 500, 0.1, 0.92, 0.5, 0.98)})
        ' Zwischen den Punkten und zwischen den Spannungen linear.
        Assert.Equal(93.0, Wechselrichter.getWirkungsgrad_prozent(30, 300, kurven, 0.95, 0.97), 6)
        ' At 30 % load the 300 V curve gives 93 % and the 500 V curve 95 %, so 400 V lies halfway
        ' at 94 %.
        Assert.Equal(94.0, Wechselrichter.getWirkungsgrad_prozent(30, 400, kurven, 0.95, 0.97), 6)
        ' Ohne Kurven: Maximum = EtaMax, Euro-Gewichtung trifft EtaEuro.
        Dim leer As New Galnelio.Data.WechselrichterKurvenListe
        Dim last As Double() = {5, 10, 20, 30, 50, 100}, gewicht As Double() = {0.03, 0.06, 0.13, 0.1, 0.48, 0.2}
        ' The six weights sum to 1, so the weighted sum is itself an efficiency in percent.
        Dim euro As Double = Enumerable.Range(0, 6).Sum(Function(i) gewicht(i) * Wechselrichter.getWirkungsgrad_prozent(CSng(last(i)), 400, leer, 0.95, 0.97))
        Assert.InRange(euro, 94.9, 95.1)
        Dim maximum As Double = Enumerable.Range(1, 100).Max(Function(i) Wechselrichter.getWirkungsgrad_prozent(i, 400, leer, 0.95, 0.97))
        ' Scanning whole loads from 1 to 100 % must never exceed the 97 % given as the second
        ' figure.
        Assert.InRange(maximum, 96.9, 97.0)
    End Sub

End Class
