''' <summary>
''' Checks the time-step yield calculation of Ertrag_Obsolete.getErtragZeitschritteMD with one fixed
''' set of inverter and module data. One test feeds a single installation with wiring "1;14", an
''' hourly day profile and a constant 15 °C, then checks the total yield and the MPP power of single
''' hours. The other builds two installations on one input through JeInstallation and Je. It then
''' checks that swapping which of the two is dark leaves both power and yield unchanged.
''' </summary>
Public Class ErtragObsoleteTests

    <Fact>
    Public Sub ObsoleterErtrag_EinTagInStunden()
        ' Ein Tag, Stundenwerte; ein String mit 1 x 14 Modulen.
        Dim strahlung As New List(Of Double) From {0, 0, 0, 0, 0, 0, 100, 250, 400, 550, 700, 800, 850, 800, 700, 550, 400, 250, 100, 0, 0, 0, 0, 0}
        ' One constant ambient temperature per hour, matching the 24 irradiance values.
        Dim temperatur As List(Of Double) = Enumerable.Repeat(15.0, 24).ToList()
        Dim r = Ertrag_Obsolete.getErtragZeitschritteMD(New List(Of List(Of Double)) From {temperatur}, New List(Of List(Of Double)) From {strahlung}, Nothing, Nothing,
                                                        New List(Of generatroInstallation) From {generatroInstallation.Installation1}, New List(Of String) From {"1;14"},
                                                        4800, 6000, 4600, New List(Of String), 97.5, 96.5, New List(Of Double) From {150}, New List(Of Double) From {600},
                                                        New List(Of Double) From {18}, 0, New List(Of Double) From {31}, New List(Of Double) From {38},
                                                        New List(Of Double) From {8.4}, New List(Of Double) From {8.9}, New List(Of Double) From {-0.14},
                                                        New List(Of Double) From {-0.12}, New List(Of Double) From {0.004}, New List(Of Double) From {0.005},
                                                        New List(Of Celltechnology) From {Celltechnology.mono}, 0.02, 0.02, 0.02, 0.15, 60, 5000, 1.0,
                                                        Nothing)
        Assert.NotNull(r)
        ' Sonnenstunden summieren sich zu 6,45 kWh/m² Einstrahlung; 3,64 kWp liefern damit zwischen 15 und 24 kWh.
        Assert.InRange(r.Ertrag_kWh, 15.0, 24.0)
        ' Hour 0 has no irradiance, so the first tracker must report exactly 0 W.
        Assert.Equal(0.0, r.MppTErgebnis(0).Pmpp_W(0))
        ' Index 12 is the 850 W/m² peak hour of the profile.
        Assert.True(r.MppTErgebnis(0).Pmpp_W(12) > 2500)
    End Sub

    ''' <summary>
    ''' Packs the arguments into one dictionary keyed 0, 1, … inside a one-element list; for example
    ''' Je(31.0, 31.0) gives {0: 31, 1: 31}, so both installations share the single outer list
    ''' entry.
    ''' </summary>
    Private Shared Function Je(Of T)(ParamArray p_Werte() As T) As List(Of Dictionary(Of Integer, T))
        Return New List(Of Dictionary(Of Integer, T)) From {Enumerable.Range(0, p_Werte.Length).ToDictionary(Function(k) k, Function(k) p_Werte(k))}
    End Function

    ''' <summary>
    ''' Both installations get identical module and wiring data for one time step and differ only in
    ''' irradiance; temperatures are passed as Nothing.
    ''' </summary>
    Private Shared Function JeInstallation(p_Strahlung0 As Double, p_Strahlung1 As Double) As Ertragsberechnung.Interface.Zeitschritte.IErtragRueckgabe
        Return Ertrag_Obsolete.getErtragZeitschritteMD(Nothing, Je(New List(Of Double) From {p_Strahlung0}, New List(Of Double) From {p_Strahlung1}), Nothing, Nothing,
                                                       Je(generatroInstallation.Installation1, generatroInstallation.Installation1), Je("1;14", "1;14"),
                                                       4800, 6000, 4600, New List(Of String), 97.5, 96.5, New List(Of Double) From {150}, New List(Of Double) From {600},
                                                       New List(Of Double) From {18}, 0, Je(31.0, 31.0), Je(38.0, 38.0), Je(8.4, 8.4), Je(8.9, 8.9), Je(-0.14, -0.14),
                                                       Je(-0.12, -0.12), Je(0.004, 0.004), Je(0.005, 0.005), Je(Celltechnology.mono, Celltechnology.mono),
                                                       0.02, 0.02, 0.02, 0.15, 60, 5000, 1.0, Nothing, False, Nothing, Nothing)
    End Function

    <Fact>
    Public Sub ObsoleterErtrag_InstallationOhneEinstrahlungLoeschtDieAnderenNicht()
        ' Zwei Installationen an einem Eingang, eine im Schatten: ihre Reihenfolge ändert das Ergebnis nicht.
        Dim dunkelZuletzt = JeInstallation(800, 0), dunkelZuerst = JeInstallation(0, 800)
        ' The lit installation must still contribute when the dark one comes after it.
        Assert.True(dunkelZuletzt.MppTErgebnis(0).Pmpp_W(0) > 0)
        ' Exact equality, not a tolerance: the result must not depend on which installation comes
        ' first.
        Assert.Equal(dunkelZuerst.MppTErgebnis(0).Pmpp_W(0), dunkelZuletzt.MppTErgebnis(0).Pmpp_W(0))
        Assert.Equal(dunkelZuerst.Ertrag_kWh, dunkelZuletzt.Ertrag_kWh)
    End Sub

End Class
