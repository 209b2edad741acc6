Imports Galnelio.Berechnung.Elektrik.Ertragsberechnung.Zeitschritte.Data

Namespace PVModulModell

    ''' <summary>Datenblattwerte des Moduls bei STC (25 °C, 1000 W/m²).</summary>
    Public Class PVModulModellTechnischeDaten
        Public Property Uoc_V As Double
        Public Property Isc_A As Double
        Public Property Umpp_V As Double
        Public Property Impp_A As Double
        ''' <summary>
        ''' Absolute change of the short-circuit current per kelvin; BerechneWerte adds it times
        ''' (module temperature − 25) to the STC photocurrent before scaling by irradiance.
        ''' </summary>
        Public Property TK_Isc_AproK As Double
        ''' <summary>
        ''' If zero or negative, BerechneWerte estimates the count as Uoc/0.6 rounded up, so 38 V
        ''' gives 64 cells.
        ''' </summary>
        Public Property ZellenInReihe As Integer
    End Class

    ''' <summary>Konstanten des Eindiodenmodells mit Serien- und Parallelwiderstand.</summary>
    Public Class PVModulModellModulKonstanten
        ''' <summary>
        ''' These defaults apply when the calculation is built with Nothing for the constants; the
        ''' diode factor scales the voltage a in BerechneWerte.
        ''' </summary>
        Public Property Diodenfaktor_n As Double = 1.3
        ''' <summary>
        ''' Negative values are clamped to 0, and at 0 Strom skips Lambert W and evaluates the diode
        ''' equation directly.
        ''' </summary>
        Public Property Serienwiderstand_Ohm As Double = 0.3
        ''' <summary>
        ''' Zero or negative is replaced by 1e9 Ω, so the shunt term U/Rsh practically vanishes
        ''' without a division by zero.
        ''' </summary>
        Public Property Parallelwiderstand_Ohm As Double = 300
        ''' <summary>
        ''' Converted to joules with c_q and used in the temperature scaling of the saturation
        ''' current.
        ''' </summary>
        Public Property Bandabstand_eV As Double = 1.12
    End Class

    ''' <summary>Betriebsbedingungen eines Rechenschritts.</summary>
    Public Class PVModulModellVariablen
        ''' <summary>
        ''' Scales the photocurrent linearly as value/1000; zero or negative makes BerechneWerte
        ''' return an all-zero result.
        ''' </summary>
        Public Property Einstrahlung_WproQm As Double
        Public Property Modultemperatur_C As Double

        Public Sub New(p_Einstrahlung_WproQm As Double, p_Modultemperatur_C As Double)
            Einstrahlung_WproQm = p_Einstrahlung_WproQm
            Modultemperatur_C = p_Modultemperatur_C
        End Sub
    End Class

    ''' <summary>Ergebnis eines Rechenschritts.</summary>
    Public Class PVModulModellErgebnis
        Public Property SpannungImMpp As Double
        Public Property StromImMpp As Double
        Public Property LeistungImMpp As Double
        Public Property Leerlaufspannung As Double
        Public Property Kurzschlussstrom As Double
    End Class

    ''' <summary>
    ''' Eindiodenmodell I = Iph - I0·(exp((U + I·Rs)/a) - 1) - (U + I·Rs)/Rsh, explizit über die
    ''' Lambert-W-Funktion gelöst (aus der Tabelle, falls übergeben und das Argument darin liegt,
    ''' sonst iterativ). Der MPP wird per Goldenem Schnitt zwischen 0 und Uoc gesucht.
    ''' </summary>
    Public Class PVModulModellBerechnung
        Private Const c_q As Double = 1.602E-19
        Private Const c_k As Double = 1.381E-23
        ''' <summary>
        ''' 25 °C in kelvin, the reference temperature for a0 and for the saturation-current
        ''' scaling.
        ''' </summary>
        Private Const c_T_STC_K As Double = 298.15

        Private ReadOnly m_Daten As PVModulModellTechnischeDaten
        Private ReadOnly m_Konstanten As PVModulModellModulKonstanten
        ''' <summary>
        ''' Sorted by X, the argument of W, so LambertW can test its range against the first and
        ''' last point; Nothing when fewer than two points were given.
        ''' </summary>
        Private ReadOnly m_LambertTabelle As List(Of Punkt)

        ''' <summary>
        ''' Must be set before BerechneWerte; each call replaces Ergebnis with a new object.
        ''' </summary>
        Public Property Variablen As PVModulModellVariablen
        Public Property Ergebnis As PVModulModellErgebnis

        ''' <summary>
        ''' Model parameters of the current step, written by BerechneWerte and read by Strom, so
        ''' Strom is only meaningful after they are assigned in that call.
        ''' </summary>
        Private m_Iph As Double, m_I0 As Double, m_a As Double, m_Rs As Double, m_Rsh As Double

        Public Sub New(p_TechnischeDaten As PVModulModellTechnischeDaten, p_Konstanten As PVModulModellModulKonstanten, p_LambertTabelle As List(Of Punkt))
            m_Daten = p_TechnischeDaten
            m_Konstanten = If(p_Konstanten, New PVModulModellModulKonstanten)
            If p_LambertTabelle IsNot Nothing AndAlso p_LambertTabelle.Count > 1 Then
                ' OrderBy builds a new sorted list and leaves the order of the caller's list
                ' unchanged.
                m_LambertTabelle = p_LambertTabelle.OrderBy(Function(p) p.X).ToList()
            End If
        End Sub

        Public Sub BerechneWerte()
            Ergebnis = New PVModulModellErgebnis
            If m_Daten Is Nothing OrElse Variablen Is Nothing OrElse Variablen.Einstrahlung_WproQm <= 0 Then Return

            Dim ns As Integer = If(m_Daten.ZellenInReihe > 0, m_Daten.ZellenInReihe, Math.Max(1, CInt(Math.Ceiling(m_Daten.Uoc_V / 0.6))))
            Dim n As Double = m_Konstanten.Diodenfaktor_n
            m_Rs = Math.Max(0, m_Konstanten.Serienwiderstand_Ohm)
            m_Rsh = If(m_Konstanten.Parallelwiderstand_Ohm > 0, m_Konstanten.Parallelwiderstand_Ohm, 1.0E+9)
            Dim eg As Double = m_Konstanten.Bandabstand_eV * c_q

            Dim t As Double = Variablen.Modultemperatur_C + 273.15
            ' a0 = n·ns·k·T/q at STC; with n = 1.3, 60 cells and 298.15 K this is about 78·0.0257
            ' V ≈ 2.00 V.
            Dim a0 As Double = n * ns * c_k * c_T_STC_K / c_q
            m_a = n * ns * c_k * t / c_q

            ' The photocurrent comes from the short-circuit point with the diode term neglected,
            ' Isc·(1 + Rs/Rsh), so 8.9 A·(1 + 0.3/300) ≈ 8.909 A. I0 then follows from I = 0 at U
            ' = Uoc.
            Dim iphStc As Double = m_Daten.Isc_A * (1 + m_Rs / m_Rsh)
            Dim i0Stc As Double = (iphStc - m_Daten.Uoc_V / m_Rsh) / (Math.Exp(m_Daten.Uoc_V / a0) - 1)
            ' I0 grows with T³ and with the band-gap exponential, which lowers the open-circuit
            ' voltage as the module warms up.
            m_I0 = i0Stc * (t / c_T_STC_K) ^ 3 * Math.Exp(eg / (n * c_k) * (1 / c_T_STC_K - 1 / t))
            ' Clamped at 0 so a large negative temperature coefficient cannot give a negative
            ' photocurrent; at 500 W/m² and 25 °C, 8.909 A becomes about 4.45 A.
            m_Iph = Math.Max(0, (iphStc + m_Daten.TK_Isc_AproK * (Variablen.Modultemperatur_C - 25)) * Variablen.Einstrahlung_WproQm / 1000)

            ' Leerlaufspannung: I(U) fällt mit U, Nullstelle per Bisektion.
            Dim uLinks As Double = 0, uRechts As Double = Math.Max(1, 2 * m_Daten.Uoc_V)
            ' Bisection on [0, max(1, 2·Uoc)] relies on Strom falling as U rises. If the current
            ' is still positive at the right end, uoc converges to that end.
            For i As Integer = 1 To 100
                Dim uMitte As Double = (uLinks + uRechts) / 2
                If Strom(uMitte) > 0 Then uLinks = uMitte Else uRechts = uMitte
            Next
            Dim uoc As Double = (uLinks + uRechts) / 2

            ' MPP per Goldenem Schnitt.
            Dim phi As Double = (Math.Sqrt(5) - 1) / 2
            Dim lo As Double = 0, hi As Double = uoc
            Dim x1 As Double = hi - phi * (hi - lo), x2 As Double = lo + phi * (hi - lo)
            Dim p1 As Double = x1 * Strom(x1), p2 As Double = x2 * Strom(x2)
            For i As Integer = 1 To 80
                If p1 < p2 Then
                    lo = x1 : x1 = x2 : p1 = p2
                    x2 = lo + phi * (hi - lo) : p2 = x2 * Strom(x2)
                Else
                    hi = x2 : x2 = x1 : p2 = p1
                    x1 = hi - phi * (hi - lo) : p1 = x1 * Strom(x1)
                End If
            Next
            Dim umpp As Double = (lo + hi) / 2
            ' Negative current near Uoc is clamped, so the reported power is never negative.
            Dim impp As Double = Math.Max(0, Strom(umpp))

            Ergebnis.SpannungImMpp = umpp
            Ergebnis.StromImMpp = impp
            Ergebnis.LeistungImMpp = umpp * impp
            Ergebnis.Leerlaufspannung = uoc
            ' Current at 0 V under the actual conditions, so it differs from the datasheet Isc as
            ' temperature and irradiance change.
            Ergebnis.Kurzschlussstrom = Math.Max(0, Strom(0))
        End Sub

        ''' <summary>Strom bei der Spannung U (explizite Lösung).</summary>
        Private Function Strom(p_U As Double) As Double
            ' Without series resistance the diode equation is already explicit in U.
            If m_Rs <= 0 Then
                Return m_Iph - m_I0 * (Math.Exp(p_U / m_a) - 1) - p_U / m_Rsh
            End If
            Dim summeR As Double = m_Rs + m_Rsh
            ' θ is kept as its logarithm because the exponent grows with U and exp would overflow
            ' at large voltages; LambertW receives ln θ.
            Dim lnTheta As Double = Math.Log(m_Rs * m_Rsh * m_I0 / (m_a * summeR)) + m_Rsh * (m_Rs * (m_Iph + m_I0) + p_U) / (m_a * summeR)
            Return (m_Rsh * (m_Iph + m_I0) - p_U) / summeR - m_a / m_Rs * LambertW(lnTheta)
        End Function

        ''' <summary>Lambert-W des Arguments exp(p_LnX).</summary>
        Private Function LambertW(p_LnX As Double) As Double
            ' The table is used only below ln x = 700, since exp near 709.8 overflows a Double,
            ' and only inside its X range. Values between neighbours are interpolated linearly,
            ' and equal X returns the upper point's Y.
            If m_LambertTabelle IsNot Nothing AndAlso p_LnX < 700 Then
                Dim x As Double = Math.Exp(p_LnX)
                If x >= m_LambertTabelle(0).X AndAlso x <= m_LambertTabelle(m_LambertTabelle.Count - 1).X Then
                    For i As Integer = 1 To m_LambertTabelle.Count - 1
                        If x <= m_LambertTabelle(i).X Then
                            Dim p0 = m_LambertTabelle(i - 1), p1 = m_LambertTabelle(i)
                            If p1.X = p0.X Then Return p1.Y
                            Return p0.Y + (p1.Y - p0.Y) * (x - p0.X) / (p1.X - p0.X)
                        End If
                    Next
                End If
            End If
            Dim w As Double
            ' Halley is used for x below e, starting at ln(1 + x); larger arguments use Newton on
            ' w + ln w = ln x, so x itself is never formed. For ln x = 1 Newton starts at w = 1
            ' with step (1 + 0 − 1)/2 = 0, so W(e) = 1 is returned at once.
            If p_LnX < 1 Then
                ' Halley-Iteration auf w·exp(w) = x.
                Dim x As Double = Math.Exp(p_LnX)
                w = Math.Log(1 + x)
                For i As Integer = 1 To 50
                    Dim ew As Double = Math.Exp(w)
                    Dim f As Double = w * ew - x
                    Dim schritt As Double = f / (ew * (w + 1) - (w + 2) * f / (2 * w + 2))
                    w -= schritt
                    ' Stops once the step is below 1e-12 relative to w, otherwise after 50 passes.
                    If Math.Abs(schritt) < 1.0E-12 * (1 + Math.Abs(w)) Then Exit For
                Next
            Else
                ' Newton auf w + ln(w) = ln(x), gut für große Argumente.
                w = If(p_LnX > Math.E, p_LnX - Math.Log(p_LnX), 1)
                For i As Integer = 1 To 50
                    Dim schritt As Double = (w + Math.Log(w) - p_LnX) / (1 + 1 / w)
                    w -= schritt
                    ' Keeps w positive so Math.Log(w) stays defined in the next step.
                    If w <= 0 Then w = 1.0E-10
                    If Math.Abs(schritt) < 1.0E-12 * (1 + Math.Abs(w)) Then Exit For
                Next
            End If
            Return w
        End Function
    End Class

End Namespace
