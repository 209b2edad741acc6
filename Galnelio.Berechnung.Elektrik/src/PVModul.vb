''' <summary>
''' Elektrisches Modell eines PV-Moduls (Eindiodenmodell mit Serienwiderstand) aus den
''' Datenblattwerten bei STC. Die Konstanten (Bandabstand, Elementarladung, Boltzmann-Konstante,
''' Bezugstemperatur und -einstrahlung) übergibt der Aufrufer.
''' </summary>
Public Module PVModul

    ''' <summary>Typischer Diodenfaktor der Zelltechnologie.</summary>
    Friend Function getTypischerDiodenfaktor(p_Celltechnology As Celltechnology) As Double
        ' Any technology not listed falls to 1.3, the same value as Poly. This value is the
        ' fallback n wherever the derived diode factor is unusable, and ModPVKennlinie.get_U_Von_I
        ' also uses it for its logarithmic voltage shift.
        Select Case p_Celltechnology
            Case Celltechnology.mono, Celltechnology.Si, Celltechnology.Silicium, Celltechnology.kristallin
                Return 1.2
            Case Celltechnology.Poly
                Return 1.3
            Case Celltechnology.amorph
                Return 1.8
            Case Celltechnology.thinfilm, Celltechnology.CIS
                Return 1.5
            Case Else
                Return 1.3
        End Select
    End Function

    ''' <summary>
    ''' Used only in getdiodenfaktor_n, to raise the plausible upper bound of n from 2.0 to 3.0 for
    ''' amorph, thinfilm and CIS.
    ''' </summary>
    Private Function istDuennschicht(p_Celltechnology As Celltechnology) As Boolean
        Return p_Celltechnology = Celltechnology.amorph OrElse p_Celltechnology = Celltechnology.thinfilm OrElse p_Celltechnology = Celltechnology.CIS
    End Function

    ''' <summary>
    ''' Gives the number of cells in series that every Ns-dependent formula in this module uses, so
    ''' all of them work with the same count.
    ''' </summary>
    Private Function getZellenanzahl(p_ZellenInReihe As Integer, p_Uoc_V As Double) As Integer
        If p_ZellenInReihe > 0 Then Return p_ZellenInReihe
        ' With no cell count given, one cell is assumed per started 0.6 V of Uoc, e.g. Uoc 37.5 V
        ' gives 62.5, rounded up to 63 cells. A zero or negative Uoc still yields 1, so later
        ' divisions by Ns stay finite. ModPVKennlinie applies the same rule.
        Return Math.Max(1, CInt(Math.Ceiling(p_Uoc_V / 0.6)))
    End Function

    ''' <summary>
    ''' Diodenfaktor n aus dem Temperaturverhalten: mit I0 = C0·T³·exp(-Eg/(n·k·T)) gilt
    ''' dU/dT = (Uoc - Ns·Eg/q)/T + n·Ns·k/q·(T·dI/dT/Isc - 3), nach n aufgelöst. Liegt der Wert
    ''' außerhalb des für die Zelltechnologie plausiblen Bereichs (oder fehlen die Koeffizienten),
    ''' gilt der typische Diodenfaktor der Technologie.
    ''' </summary>
    Public Function getdiodenfaktor_n(p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                                      p_Uoc_V As Decimal, p_Isc_A As Decimal,
                                      p_TK_Impp_AproK As Decimal, p_TK_Umpp_VproK As Decimal,
                                      p_Egap_J As Decimal, p_Elementarladung_C As Decimal,
                                      p_T_STC_K As Decimal, p_Boltzmann_JproK As Decimal) As Decimal
        ' The typical value is fetched first so that every rejection path below can return it as
        ' Decimal.
        Dim typisch As Double = getTypischerDiodenfaktor(p_Celltechnology)
        Dim ns As Integer = getZellenanzahl(p_ZellenInReihe, CDbl(p_Uoc_V))
        Dim q As Double = CDbl(p_Elementarladung_C), k As Double = CDbl(p_Boltzmann_JproK), t As Double = CDbl(p_T_STC_K)
        ' TK_Umpp stands in for dUoc/dT here and must be negative. A zero or positive coefficient,
        ' a non-positive Isc or non-positive physical constants skip the derivation entirely.
        If p_Isc_A <= 0 OrElse p_TK_Umpp_VproK >= 0 OrElse q <= 0 OrElse k <= 0 OrElse t <= 0 Then Return CDec(typisch)

        ' TK_Impp stands in for dIsc/dT. If T·TK_Impp/Isc equals 3 the denominator is zero and n
        ' becomes infinite or NaN, which the range check below catches.
        Dim nenner As Double = ns * k / q * (t * CDbl(p_TK_Impp_AproK) / CDbl(p_Isc_A) - 3)
        Dim n As Double = (CDbl(p_TK_Umpp_VproK) - (CDbl(p_Uoc_V) - ns * CDbl(p_Egap_J) / q) / t) / nenner
        ' The accepted range is 1 to 2 for crystalline cells and 1 to 3 for thin-film cells. Any
        ' result outside it, or NaN, is treated as a failed fit.
        Dim nMax As Double = If(istDuennschicht(p_Celltechnology), 3.0, 2.0)
        If Double.IsNaN(n) OrElse n < 1.0 OrElse n > nMax Then Return CDec(typisch)
        Return CDec(n)
    End Function

    ''' <summary>
    ''' Vorfaktor C0 des Sättigungsstroms I0(T) = C0·T³·exp(-Eg/(n·k·T)), so dass das Modell bei STC
    ''' Uoc und Isc trifft: I0 = Isc / (exp(Uoc/(n·Ns·k·T/q)) - 1).
    ''' </summary>
    Public Function gettemperaturkoef_C0(p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                                         p_Uoc_V As Decimal, p_Isc_A As Decimal,
                                         p_TK_Impp_AproK As Decimal, p_TK_Umpp_VproK As Decimal,
                                         p_Diodenfaktor_n As Decimal, p_Elementarladung_C As Decimal,
                                         p_T_STC_K As Decimal, p_Boltzmann_JproK As Decimal, p_Egap_J As Decimal) As Decimal
        Dim n As Double = CDbl(p_Diodenfaktor_n)
        Dim t As Double = CDbl(p_T_STC_K), k As Double = CDbl(p_Boltzmann_JproK), q As Double = CDbl(p_Elementarladung_C)
        If n <= 0 OrElse t <= 0 OrElse k <= 0 OrElse q <= 0 OrElse p_Isc_A <= 0 Then Return 0
        ' Passing k·T/q as the thermal voltage gives I0 at STC from Uoc and Isc, ignoring any
        ' shunt path.
        Dim i0 As Double = getI0_STC(CDbl(p_Isc_A), CDbl(p_Uoc_V), n, getZellenanzahl(p_ZellenInReihe, CDbl(p_Uoc_V)), k * t / q)
        ' Dividing out T³·exp(-Eg/(n·k·T)) at T_STC makes getUocDiodenmodell reproduce this I0
        ' exactly at STC temperature.
        Dim c0 As Double = i0 / (t ^ 3 * Math.Exp(-CDbl(p_Egap_J) / (n * k * t)))
        ' CDec throws on values beyond the Decimal range, so huge or non-finite results are mapped
        ' to 0. Callers read c0 <= 0 as meaning no diode temperature model and skip that branch.
        If Double.IsNaN(c0) OrElse Double.IsInfinity(c0) OrElse c0 > 1.0E+27 Then Return 0
        Return CDec(c0)
    End Function

    ''' <summary>
    ''' Serienwiderstand aus der MPP-Bedingung d(U·I)/dI = 0 im Datenblatt-MPP:
    ''' Rs = Umpp/Impp - n·Ns·Vt/(Isc - Impp + I0), nicht negativ.
    ''' </summary>
    Public Function getserienwiderstand_Rs(p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                                           p_Uoc_V As Decimal, p_Umpp_V As Decimal, p_Isc_A As Decimal, p_Impp_A As Decimal,
                                           p_TK_Impp_AproK As Decimal, p_TK_Umpp_VproK As Decimal,
                                           p_Diodenfaktor_n As Decimal, p_Egap_J As Decimal, p_Elementarladung_C As Decimal,
                                           p_T_STC_K As Decimal, p_Boltzmann_JproK As Decimal) As Decimal
        ' Rs is 0 when no MPP lies strictly inside (0, Isc) or when n or q is unusable. A zero Rs
        ' simply drops the Rs term in getUmpp2_V_Double.
        If p_Impp_A <= 0 OrElse p_Isc_A <= p_Impp_A OrElse p_Diodenfaktor_n <= 0 OrElse p_Elementarladung_C <= 0 Then Return 0
        Dim ns As Integer = getZellenanzahl(p_ZellenInReihe, CDbl(p_Uoc_V))
        ' a is the modified thermal voltage of the whole cell string, n·Ns·k·T/q, about 1.85 V for
        ' n 1.2, Ns 60 at 25 °C.
        Dim a As Double = CDbl(p_Diodenfaktor_n) * ns * CDbl(p_Boltzmann_JproK) * CDbl(p_T_STC_K) / CDbl(p_Elementarladung_C)
        ' a/(n·Ns) is passed back as Vt so that getI0_STC rebuilds the same a internally.
        Dim i0 As Double = getI0_STC(CDbl(p_Isc_A), CDbl(p_Uoc_V), CDbl(p_Diodenfaktor_n), ns, a / (CDbl(p_Diodenfaktor_n) * ns))
        ' From I = Isc - I0·(exp((U+I·Rs)/a) - 1) it follows that dU/dI = -Rs - a/(Isc - I + I0).
        ' Setting this equal to -Umpp/Impp at the MPP gives this line. A negative result is
        ' clamped to 0.
        Dim rs As Double = CDbl(p_Umpp_V) / CDbl(p_Impp_A) - a / (CDbl(p_Isc_A) - CDbl(p_Impp_A) + i0)
        Return CDec(Math.Max(0, rs))
    End Function

    Private Function getI0_STC(p_Isc_A As Double, p_Uoc_V As Double, p_n As Double, p_Ns As Integer, p_Vt_V As Double) As Double
        ' Open-circuit condition Isc = I0·(exp(Uoc/(n·Ns·Vt)) - 1). For example, Uoc 37.5 V, n
        ' 1.2, Ns 60 and Vt 0.0257 V give an exponent of about 20.3 and I0 of about 1.4e-8 A at
        ' Isc 9 A. If the exponential overflows, I0 becomes 0.
        Return p_Isc_A / (Math.Exp(p_Uoc_V / (p_n * p_Ns * p_Vt_V)) - 1)
    End Function

    ''' <summary>
    ''' MPP-Strom: linear mit der Einstrahlung, Temperaturkoeffizient absolut (A/K).
    ''' </summary>
    Public Function getIMpp_A(p_Temperatur_C As Decimal, p_Einstrahlung_WproQm As Decimal, p_TK_Impp_AproK As Decimal,
                              p_Impp_A As Decimal, p_Referenztemperatur_C As Decimal, p_Referenzeinstrahlung_WproQm As Decimal) As Decimal
        ' Without irradiance, or with an invalid reference, no current flows.
        If p_Einstrahlung_WproQm <= 0 OrElse p_Referenzeinstrahlung_WproQm <= 0 Then Return 0
        ' The temperature correction is applied before scaling with irradiance. For example, Impp
        ' 8.5 A, TK 0.004 A/K, 45 °C against 25 °C and 500 W/m² against 1000 W/m² give 8.58·0.5 =
        ' 4.29 A. Negative results are clamped to 0.
        Return Math.Max(0D, (p_Impp_A + p_TK_Impp_AproK * (p_Temperatur_C - p_Referenztemperatur_C)) * p_Einstrahlung_WproQm / p_Referenzeinstrahlung_WproQm)
    End Function

    ''' <summary>
    ''' Kurzschlussstrom: linear mit der Einstrahlung, Temperaturkoeffizient absolut (A/K).
    ''' </summary>
    Public Function getIsc_A(p_Temperatur_C As Decimal, p_Einstrahlung_WproQm As Decimal, p_TK_Isc_AproK As Decimal,
                             p_Isc_A As Decimal, p_Referenztemperatur_C As Decimal, p_Referenzeinstrahlung_WproQm As Decimal) As Decimal
        If p_Einstrahlung_WproQm <= 0 OrElse p_Referenzeinstrahlung_WproQm <= 0 Then Return 0
        ' Same scheme as getIMpp_A, with the Isc coefficient. A strongly negative coefficient
        ' cannot drive the current below 0.
        Return Math.Max(0D, (p_Isc_A + p_TK_Isc_AproK * (p_Temperatur_C - p_Referenztemperatur_C)) * p_Einstrahlung_WproQm / p_Referenzeinstrahlung_WproQm)
    End Function

    ''' <summary>
    ''' MPP-Spannung eines Moduls bei Modultemperatur und Einstrahlung:
    ''' Umpp(T,G) = Umpp + TK·(T - Tref) + n·Ns·Vt(T)·ln(G/Gref) + Rs·(Impp(T) - Impp(T,G)).
    ''' Ohne Temperaturkoeffizient folgt die Temperaturabhängigkeit dem Diodenmodell mit C0.
    ''' Die Einstrahlung wird auf p_EinstrahlungMax_WproQm begrenzt; ohne Einstrahlung ist die Spannung 0.
    ''' </summary>
    Public Function getUmpp2_V_Double(p_Temperatur_C As Double, p_Einstrahlung_WproQm As Double,
                                      p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                                      p_Uoc_V As Double, p_Umpp_V As Double, p_Isc_A As Double, p_Impp_A As Double,
                                      p_TK_Impp_AproK As Double, p_TK_Umpp_VproK As Double,
                                      p_Diodenfaktor_n As Double, p_Temperaturkoef_C0 As Double, p_Serienwiderstand_Rs As Double,
                                      p_EinstrahlungMax_WproQm As Double, p_Egap_J As Double, p_Elementarladung_C As Double,
                                      p_T_STC_K As Double, p_KelvinOffset As Double, p_Referenztemperatur_C As Double,
                                      p_Referenzeinstrahlung_WproQm As Double, p_Boltzmann_JproK As Double) As Double
        If p_Einstrahlung_WproQm <= 0 OrElse p_Referenzeinstrahlung_WproQm <= 0 Then Return 0
        Dim g As Double = p_Einstrahlung_WproQm
        ' The irradiance cap applies only when it is positive; zero or a negative value means no
        ' cap.
        If p_EinstrahlungMax_WproQm > 0 Then g = Math.Min(g, p_EinstrahlungMax_WproQm)
        Dim ns As Integer = getZellenanzahl(p_ZellenInReihe, p_Uoc_V)
        ' A non-positive n from the caller falls back to the technology's typical value, so the
        ' log term is never lost.
        Dim n As Double = If(p_Diodenfaktor_n > 0, p_Diodenfaktor_n, getTypischerDiodenfaktor(p_Celltechnology))
        ' The caller supplies the Kelvin offset, so the temperature scale follows its constants.
        Dim tK As Double = p_Temperatur_C + p_KelvinOffset
        Dim vt As Double = p_Boltzmann_JproK * tK / p_Elementarladung_C

        Dim uT As Double = p_Umpp_V
        ' A datasheet TK_Umpp takes priority. Otherwise the shift of Uoc in the diode model
        ' between T and Tref is applied to Umpp. With neither, Umpp keeps its reference value at
        ' every temperature.
        If p_TK_Umpp_VproK <> 0 Then
            uT += p_TK_Umpp_VproK * (p_Temperatur_C - p_Referenztemperatur_C)
        ElseIf p_Temperaturkoef_C0 > 0 Then
            uT += getUocDiodenmodell(tK, n, ns, p_Isc_A, p_Temperaturkoef_C0, p_Egap_J, p_Elementarladung_C, p_Boltzmann_JproK) -
                  getUocDiodenmodell(p_Referenztemperatur_C + p_KelvinOffset, n, ns, p_Isc_A, p_Temperaturkoef_C0, p_Egap_J, p_Elementarladung_C, p_Boltzmann_JproK)
        End If

        Dim imppT As Double = p_Impp_A + p_TK_Impp_AproK * (p_Temperatur_C - p_Referenztemperatur_C)
        Dim imppTG As Double = imppT * g / p_Referenzeinstrahlung_WproQm
        ' Below Gref the log term lowers the voltage, and the Rs term adds back the smaller drop
        ' across Rs. For example, a log term of 1.85·ln 0.5 ≈ -1.28 V is nearly offset by 0.3
        ' Ω·(8.5 - 4.25) A ≈ +1.28 V.
        Dim u As Double = uT + n * ns * vt * Math.Log(g / p_Referenzeinstrahlung_WproQm) + p_Serienwiderstand_Rs * (imppT - imppTG)
        ' High irradiance combined with high temperature can push the sum below 0, so the result
        ' is clamped.
        Return Math.Max(0, u)
    End Function

    Private Function getUocDiodenmodell(p_T_K As Double, p_n As Double, p_Ns As Integer, p_Isc_A As Double, p_C0 As Double,
                                        p_Egap_J As Double, p_q As Double, p_k As Double) As Double
        ' I0 at the given temperature from C0. The result is used only as a difference of two
        ' temperatures, so errors common to both cancel out.
        Dim i0 As Double = p_C0 * p_T_K ^ 3 * Math.Exp(-p_Egap_J / (p_n * p_k * p_T_K))
        ' A zero I0, e.g. from C0 = 0 or an underflowing exponential, yields 0 instead of a
        ' logarithm of infinity.
        If i0 <= 0 Then Return 0
        Return p_n * p_Ns * p_k * p_T_K / p_q * Math.Log(p_Isc_A / i0 + 1)
    End Function

    ''' <summary>
    ''' MPP-Spannung aus den Datenblattwerten; Diodenfaktor, C0 und Rs werden aus ihnen bestimmt.
    ''' </summary>
    Public Function getUmpp_V(p_Temperatur_C As Decimal, p_Einstrahlung_WproQm As Decimal,
                              p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                              p_Uoc_V As Decimal, p_Umpp_V As Decimal, p_Isc_A As Decimal, p_Impp_A As Decimal,
                              p_TK_Impp_AproK As Decimal, p_TK_Umpp_VproK As Decimal,
                              p_EinstrahlungMax_WproQm As Decimal, p_Egap_J As Decimal, p_Elementarladung_C As Decimal,
                              p_T_STC_K As Decimal, p_KelvinOffset As Decimal, p_Referenztemperatur_C As Decimal,
                              p_Referenzeinstrahlung_WproQm As Decimal, p_Boltzmann_JproK As Decimal) As Decimal
        ' n must come first because both C0 and Rs are derived from it. The Double variant accepts
        ' all three ready-made, so a caller can derive them once and reuse them.
        Dim n As Decimal = getdiodenfaktor_n(p_Celltechnology, p_ZellenInReihe, p_Uoc_V, p_Isc_A, p_TK_Impp_AproK, p_TK_Umpp_VproK,
                                             p_Egap_J, p_Elementarladung_C, p_T_STC_K, p_Boltzmann_JproK)
        Dim c0 As Decimal = gettemperaturkoef_C0(p_Celltechnology, p_ZellenInReihe, p_Uoc_V, p_Isc_A, p_TK_Impp_AproK, p_TK_Umpp_VproK,
                                                 n, p_Elementarladung_C, p_T_STC_K, p_Boltzmann_JproK, p_Egap_J)
        Dim rs As Decimal = getserienwiderstand_Rs(p_Celltechnology, p_ZellenInReihe, p_Uoc_V, p_Umpp_V, p_Isc_A, p_Impp_A,
                                                   p_TK_Impp_AproK, p_TK_Umpp_VproK, n, p_Egap_J, p_Elementarladung_C, p_T_STC_K, p_Boltzmann_JproK)
        Return CDec(getUmpp2_V_Double(CDbl(p_Temperatur_C), CDbl(p_Einstrahlung_WproQm), p_Celltechnology, p_ZellenInReihe,
                                      CDbl(p_Uoc_V), CDbl(p_Umpp_V), CDbl(p_Isc_A), CDbl(p_Impp_A), CDbl(p_TK_Impp_AproK), CDbl(p_TK_Umpp_VproK),
                                      CDbl(n), CDbl(c0), CDbl(rs), CDbl(p_EinstrahlungMax_WproQm), CDbl(p_Egap_J), CDbl(p_Elementarladung_C),
                                      CDbl(p_T_STC_K), CDbl(p_KelvinOffset), CDbl(p_Referenztemperatur_C), CDbl(p_Referenzeinstrahlung_WproQm),
                                      CDbl(p_Boltzmann_JproK)))
    End Function

    ''' <summary>
    ''' Leerlaufspannung bei Modultemperatur und Einstrahlung:
    ''' Uoc(T,G) = Uoc + TK_Uoc·(T - Tref) + n·Ns·Vt(T)·ln(G/Gref). Fehlt TK_Uoc, wird er aus TK_Umpp
    ''' (relativ gleich) geschätzt, fehlen beide, folgt die Temperatur dem Diodenmodell.
    ''' </summary>
    Public Function getUoc_V(p_Temperatur_C As Decimal, p_Einstrahlung_WproQm As Decimal,
                             p_Celltechnology As Celltechnology, p_ZellenInReihe As Integer,
                             p_Uoc_V As Decimal, p_Umpp_V As Decimal, p_Isc_A As Decimal, p_Impp_A As Decimal,
                             p_TK_Impp_AproK As Decimal, p_TK_Umpp_VproK As Decimal, p_TK_Uoc_VproK As Decimal,
                             p_EinstrahlungMax_WproQm As Decimal, p_Egap_J As Decimal, p_Elementarladung_C As Decimal,
                             p_T_STC_K As Decimal, p_KelvinOffset As Decimal, p_Referenztemperatur_C As Decimal,
                             p_Referenzeinstrahlung_WproQm As Decimal, p_Boltzmann_JproK As Decimal) As Decimal
        If p_Einstrahlung_WproQm <= 0 OrElse p_Referenzeinstrahlung_WproQm <= 0 Then Return 0
        Dim g As Double = CDbl(p_Einstrahlung_WproQm)
        If p_EinstrahlungMax_WproQm > 0 Then g = Math.Min(g, CDbl(p_EinstrahlungMax_WproQm))
        Dim ns As Integer = getZellenanzahl(p_ZellenInReihe, CDbl(p_Uoc_V))
        Dim n As Decimal = getdiodenfaktor_n(p_Celltechnology, p_ZellenInReihe, p_Uoc_V, p_Isc_A, p_TK_Impp_AproK, p_TK_Umpp_VproK,
                                             p_Egap_J, p_Elementarladung_C, p_T_STC_K, p_Boltzmann_JproK)
        Dim q As Double = CDbl(p_Elementarladung_C), k As Double = CDbl(p_Boltzmann_JproK)
        Dim dT As Double = CDbl(p_Temperatur_C - p_Referenztemperatur_C)
        Dim tK As Double = CDbl(p_Temperatur_C + p_KelvinOffset)

        Dim uT As Double = CDbl(p_Uoc_V)
        ' Order of precedence: the datasheet TK_Uoc, then TK_Umpp with the same relative value,
        ' then the diode model.
        If p_TK_Uoc_VproK <> 0 Then
            uT += CDbl(p_TK_Uoc_VproK) * dT
        ElseIf p_TK_Umpp_VproK <> 0 AndAlso p_Umpp_V > 0 Then
            ' TK_Umpp is scaled by Uoc/Umpp. For example, -0.12 V/K with Umpp 31 V and Uoc 38 V
            ' gives about -0.147 V/K, which is about -2.94 V at 20 K above Tref.
            uT += CDbl(p_TK_Umpp_VproK / p_Umpp_V * p_Uoc_V) * dT
        Else
            Dim c0 As Decimal = gettemperaturkoef_C0(p_Celltechnology, p_ZellenInReihe, p_Uoc_V, p_Isc_A, p_TK_Impp_AproK, p_TK_Umpp_VproK,
                                                     n, p_Elementarladung_C, p_T_STC_K, p_Boltzmann_JproK, p_Egap_J)
            ' C0 is derived only in this branch. If it is 0, the voltage stays at its reference
            ' value apart from the irradiance term.
            If c0 > 0 Then
                uT += getUocDiodenmodell(tK, CDbl(n), ns, CDbl(p_Isc_A), CDbl(c0), CDbl(p_Egap_J), q, k) -
                      getUocDiodenmodell(CDbl(p_Referenztemperatur_C + p_KelvinOffset), CDbl(n), ns, CDbl(p_Isc_A), CDbl(c0), CDbl(p_Egap_J), q, k)
            End If
        End If
        ' The irradiance term uses the thermal voltage at module temperature, and the irradiance
        ' after capping.
        Dim u As Double = uT + CDbl(n) * ns * k * tK / q * Math.Log(g / CDbl(p_Referenzeinstrahlung_WproQm))
        Return CDec(Math.Max(0, u))
    End Function

    ''' <summary>
    ''' Modultemperatur nach dem Ross-Ansatz: T_Modul = T_Umgebung + k·G, mit k je Montageart
    ''' (Temperaturerhöhung bei der Bezugseinstrahlung).
    ''' </summary>
    Public Function GetModulTemperatur(p_Einstrahlung_WproQm As Double, p_Umgebungstemperatur_C As Double,
                                       p_Installation As generatroInstallation, p_Referenzeinstrahlung_WproQm As Double) As Double
        ' Without irradiance the module is at ambient temperature.
        If p_Einstrahlung_WproQm <= 0 OrElse p_Referenzeinstrahlung_WproQm <= 0 Then Return p_Umgebungstemperatur_C
        Dim erhoehungBeiReferenz_K As Double
        ' Each installation has a fixed rise at reference irradiance. Any value not listed
        ' receives the largest rise, 56.3 K.
        Select Case p_Installation
            Case generatroInstallation.Installation1
                erhoehungBeiReferenz_K = 20.8
            Case generatroInstallation.Installation2
                erhoehungBeiReferenz_K = 34.2
            Case generatroInstallation.Installation3
                erhoehungBeiReferenz_K = 45.5
            Case Else
                erhoehungBeiReferenz_K = 56.3
        End Select
        ' The rise scales linearly with irradiance. For example, Installation2 at 20 °C and 800 of
        ' 1000 W/m² gives 20 + 34.2·0.8 = 47.36 °C. getMaxLeistungAnGenerator passes hourly kWh/m²
        ' times 1000 against a reference of 1000.
        Return p_Umgebungstemperatur_C + erhoehungBeiReferenz_K * p_Einstrahlung_WproQm / p_Referenzeinstrahlung_WproQm
    End Function

End Module
