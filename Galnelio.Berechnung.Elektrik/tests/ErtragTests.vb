Imports Galnelio.Berechnung

Public Class ErtragTests

    ' Modul 260 Wp (60 Zellen), Datenblattwerte bei STC.
    Private Const c_Umpp As Double = 31.0, c_Uoc As Double = 38.0, c_Impp As Double = 8.4, c_Isc As Double = 8.9

    ' Häufigkeitstabelle: Index = W/m², Wert = Stunden; 1230 Klassen wie die Wettersynthese.
    Private Shared Function Tabelle() As Integer()
        ' Classes 100 to 1000 W/m² in steps of 100 get 1000 down to 100 hours, which makes 5500
        ' hours and 2200 kWh/m² in total; all other classes stay 0.
        Dim h(1229) As Integer
        For g As Integer = 100 To 1000 Step 100
            h(g) = 1100 - g
        Next
        Return h
    End Function

    Private Shared Function Temperaturen(p_Grad As Double) As Double()
        Return Enumerable.Repeat(p_Grad, 1230).ToArray()
    End Function

    ''' <summary>
    ''' Runs one input with a single wiring string at a constant ambient temperature; only the AC
    ''' limit and the minimum MPP voltage vary between calls.
    ''' </summary>
    Private Shared Function Rechne(p_Wiring As String, p_Umgebung_C As Double, Optional p_PacMax As Double = 5000, Optional p_UmppMin As Double = 150) As Double
        Dim note As String = ""
        Dim r As Double() = Ertrag.getErtrag_Double(New List(Of Integer()) From {Tabelle()}, New List(Of Double()) From {Temperaturen(p_Umgebung_C)},
                                                    generatroInstallation.Installation1, {p_Wiring}, 4800, 6000, 4600, New String() {},
                                                    97.5, 96.5, p_UmppMin, 600, {18.0}, {c_Umpp}, {c_Uoc}, {c_Impp}, {c_Isc},
                                                    {-0.14}, {-0.12}, {0.004}, {0.005}, Celltechnology.mono, 0.02, 0.02, 0.02, 0.15, 60,
                                                    p_PacMax, 1.0, note, False)
        ' Only the first entry of the returned array is checked.
        Return r(0)
    End Function

    <Fact>
    Public Sub Ertrag_UndPerformanceRatio_EinerVerschaltung()
        Dim e10 As Double = Rechne("1;10", 15)
        Dim e14 As Double = Rechne("1;14", 15)
        Assert.True(e10 > 0)
        Assert.True(e14 > e10 * 1.3)

        Dim h As Integer() = Tabelle()
        ' The yield in kWh becomes Wh. The area is 14·1.640 m·0.990 m ≈ 22.73 m², so the reference
        ' is about 2200 kWh/m²·22.73 m²·0.16 ≈ 8000 kWh.
        Dim pr As Decimal = Performanceratio.getPerformanceRatio(CDec(e14) * 1000D, h, 14, 0.16D, 1640D, 990D, 60D)
        Assert.InRange(pr, 0.6D, 0.95D)
    End Sub

    <Fact>
    Public Sub Ertrag_HeissesModul_WenigerErtrag()
        ' A 35 °C ambient must cost more than 3 % of yield compared with 0 °C.
        Assert.True(Rechne("1;14", 35) < Rechne("1;14", 0) * 0.97)
    End Sub

    <Fact>
    Public Sub Ertrag_Wechselrichtergrenzen()
        ' AC-Grenze 1000 W: nie mehr als 1000 W je Stunde (nach 15 % Verlust).
        Dim stunden As Integer = Tabelle().Sum()
        Dim begrenzt As Double = Rechne("1;14", 15, 1000)
        ' With 5500 hours the bound is 1000·0.85·5500/1000 = 4675 kWh, plus a small tolerance.
        Assert.True(begrenzt <= 1000 * 0.85 * stunden / 1000 + 0.001)
        Assert.True(begrenzt < Rechne("1;14", 15) * 0.9)
        ' String unter der minimalen MPP-Spannung (5 Module ≈ 150 V < 400 V): keine Einspeisung.
        Assert.Equal(0.0, Rechne("1;5", 15, 5000, 400))
    End Sub

End Class
