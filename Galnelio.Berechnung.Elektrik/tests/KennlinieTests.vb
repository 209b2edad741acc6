Imports Galnelio.PVKennline

Public Class KennlinieTests

    Private Shared Function Daten() As PVModulDaten
        Return New PVModulDaten With {.m_Uoc_V = 38.0, .m_Isc_A = 8.9, .m_Umpp_V = 31.0, .m_Impp_A = 8.4,
                                      .m_TK_Umpp_VproK = -0.14, .m_TK_Impp_AproK = 0.004,
                                      .m_Celltechnology = Celltechnology.mono, .m_ZellenInReihe = 60}
    End Function

    Private Shared Function Kurve(p_Temperatur As Double) As List(Of System.Drawing.PointF)
        Dim d As PVModulDaten = Daten()
        ' Uses 200 current steps from 0 to Isc at 1000 W/m² and turns them into voltage points
        ' with parameters derived from the module data.
        Return ModPVKennlinie.get_U_Von_I(ModPVKennlinie.get_I_Steps(New I_Steps_Uebergabe With {.m_StufenAnzahl = 200, .m_I_max = d.m_Isc_A}),
                                          1000, p_Temperatur, ModPVKennlinie.getEickerParameter(d), d)
    End Function

    <Fact>
    Public Sub Kennlinie_IscUocUndMpp()
        Dim k = Kurve(25)
        ' The curve must run from short circuit (U = 0, I = Isc) to open circuit (I = 0, U close
        ' to Uoc).
        Assert.Equal(0.0F, k.First().X)
        Assert.Equal(8.9F, k.First().Y, 3)
        Assert.Equal(0.0F, k.Last().Y)
        Assert.InRange(k.Last().X, 37.9F, 38.1F)
        Dim pMax As Double = k.Max(Function(p) CDbl(p.X) * p.Y)
        ' Maximum power must lie within 1 % of 31 V·8.4 A = 260.4 W.
        Assert.InRange(pMax, 31.0 * 8.4 * 0.99, 31.0 * 8.4 * 1.01)
    End Sub

    <Fact>
    Public Sub Kennlinie_UocFaelltMitTemperatur()
        ' A 35 K change in either direction must move Uoc by more than 3 V.
        Assert.True(Kurve(60).Last().X < Kurve(25).Last().X - 3)
        Assert.True(Kurve(-10).Last().X > Kurve(25).Last().X + 3)
    End Sub

End Class
