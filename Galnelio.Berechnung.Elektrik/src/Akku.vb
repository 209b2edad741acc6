''' <summary>Art der Verbraucher eines Lastprofils.</summary>
Public Enum VerbraucherArt
    ''' <summary>Haushalt/Gebäude.</summary>
    Gebaeude = 0
    ''' <summary>Sonstige Verbraucher.</summary>
    Sonstige = 1
End Enum

''' <summary>Technische Daten eines PV-Speichers für die Simulation.</summary>
Public Class AkkuTechnischeDaten
    ''' <summary>
    ''' Efficiency as a factor, not a percentage: discharging by P watts for dt hours takes P /
    ''' factor × dt Wh out of the stored energy.
    ''' </summary>
    Public ReadOnly Property WirkungsgradEntLadenAbsolut As Double
    ''' <summary>
    ''' Efficiency as a factor: charging at P watts for dt hours adds P × factor × dt Wh to the
    ''' stored energy.
    ''' </summary>
    Public ReadOnly Property WirkungsgradLadenAbsolut As Double
    ''' <summary>Dauerladeleistung; 0 = unbegrenzt.</summary>
    Public ReadOnly Property LeistungLadenDauer_W As Double
    ''' <summary>Dauerentladeleistung; 0 = unbegrenzt.</summary>
    Public ReadOnly Property LeistungEntLadenDauer_W As Double
    ''' <summary>Energieinhalt, bis zu dem entladen wird.</summary>
    Public ReadOnly Property Entladung_bis_Wh As Double
    ''' <summary>
    ''' Upper bound of the state of charge. If it is below Entladung_bis_Wh, Simuliere raises the
    ''' upper bound to that value, which leaves no usable capacity.
    ''' </summary>
    Public ReadOnly Property Kapatzitaet_Wh As Double
    ''' <summary>Entladen erst, wenn der Fehlbetrag diese Leistung übersteigt.</summary>
    Public ReadOnly Property EntladeSchwelle_W As Double
    ''' <summary>Teilzyklen ohne Vollladung, nach denen aus dem Netz voll geladen wird; 0 = nie.</summary>
    Public ReadOnly Property TeilZyklenBisZwangsladung As Integer
    ''' <summary>Tage ohne Vollladung, nach denen aus dem Netz voll geladen wird; 0 = nie.</summary>
    Public ReadOnly Property TageBisZwangsladung As Integer
    ''' <summary>Darf der Speicher zu Beginn vorgeladen sein?</summary>
    Public ReadOnly Property VorladungMoeglich As Boolean
    ''' <summary>Netzparallel: Überschuss wird eingespeist, sonst abgeregelt.</summary>
    Public ReadOnly Property Netzparallel As Boolean
    Public ReadOnly Property Berechnungssystem As Integer
    ''' <summary>Eigenverbrauch des Speichers (Bereitschaft), zählt zu den Speicherverlusten.</summary>
    Public ReadOnly Property Eigenverbrauch_W As Double

    Public Sub New(p_WirkungsgradEntLadenAbsolut As Double, p_WirkungsgradLadenAbsolut As Double,
                   p_LeistungLadenDauer_W As Double, p_LeistungEntLadenDauer_W As Double,
                   p_Entladung_bis_Wh As Double, p_Kapatzitaet_Wh As Double, p_EntladeSchwelle_W As Double,
                   p_TeilZyklenBisZwangsladung As Integer, p_TageBisZwangsladung As Integer,
                   p_VorladungMoeglich As Boolean, p_Netzparallel As Boolean, p_Berechnungssystem As Integer,
                   p_Eigenverbrauch_W As Double)
        ' A value of 0 or less becomes 1, meaning lossless. Simuliere divides by both
        ' efficiencies, so this also keeps those divisions away from zero.
        WirkungsgradEntLadenAbsolut = If(p_WirkungsgradEntLadenAbsolut > 0, p_WirkungsgradEntLadenAbsolut, 1)
        WirkungsgradLadenAbsolut = If(p_WirkungsgradLadenAbsolut > 0, p_WirkungsgradLadenAbsolut, 1)
        LeistungLadenDauer_W = p_LeistungLadenDauer_W
        LeistungEntLadenDauer_W = p_LeistungEntLadenDauer_W
        Entladung_bis_Wh = p_Entladung_bis_Wh
        Kapatzitaet_Wh = p_Kapatzitaet_Wh
        EntladeSchwelle_W = p_EntladeSchwelle_W
        TeilZyklenBisZwangsladung = p_TeilZyklenBisZwangsladung
        TageBisZwangsladung = p_TageBisZwangsladung
        VorladungMoeglich = p_VorladungMoeglich
        Netzparallel = p_Netzparallel
        Berechnungssystem = p_Berechnungssystem
        Eigenverbrauch_W = p_Eigenverbrauch_W
    End Sub
End Class

''' <summary>
''' Ergebnis einer Speichersimulation: Zeitreihen in W je Zeitschritt und Kennzahlen. Werte je
''' Verbraucherart werden nach dem Anteil dieser Art an der Last im jeweiligen Zeitschritt zugeteilt.
''' </summary>
Public Class AkkuSimulationErgebnis
    Public Property AkkuArtikelnummer As String
    ''' <summary>
    ''' Simuliere adds one value per time step, in watts, to this list and to the next two lists.
    ''' </summary>
    Public ReadOnly Property LeistungEingespeisstNetz_W As New List(Of Double)
    Public ReadOnly Property LeistungEingespeisstNetzOhnePVSpeicher_W As New List(Of Double)
    Public ReadOnly Property SpeicherVerluste_W As New List(Of Double)
    ''' <summary>
    ''' Simuliere adds one value per block of steps that covers a day. The last block can be
    ''' shorter.
    ''' </summary>
    Public ReadOnly Property LadbareEnergieProTag_Wh As New List(Of Double)
    Public ReadOnly Property EntLadbareEnergieProTag_Wh As New List(Of Double)
    ''' <summary>Vollzyklen: entladene Energie durch nutzbare Kapazität.</summary>
    Public Property GesamtZyclen As Double
    ''' <summary>Anzahl der Entladephasen (je Wechsel vom Laden zum Entladen eine).</summary>
    Public Property TeilZyclen As Integer

    ''' <summary>
    ''' These series hold one value per simulated step and share the index t. Last_W is the
    ''' exception: it is copied whole from the load profile and can be longer.
    ''' </summary>
    Friend ReadOnly Erzeugung_W As New List(Of Double)
    Friend ReadOnly Last_W As New Dictionary(Of VerbraucherArt, List(Of Double))
    Friend ReadOnly LastGesamt_W As New List(Of Double)
    Friend ReadOnly Bezug_W As New List(Of Double)
    Friend ReadOnly BezugOhnePVSpeicher_W As New List(Of Double)
    Friend ReadOnly Eigenversorgung_W As New List(Of Double)
    Friend ReadOnly Direkt_W As New List(Of Double)

    ''' <summary>
    ''' Scales each step value by this type's share of the total load at that step. For example,
    ''' with a total load of 1000 W, a building load of 750 W and a value of 400 W, the result is
    ''' 300 W. Steps with zero total load, a missing type, or no load value give 0.
    ''' </summary>
    Private Function Anteil(p_Reihe As List(Of Double), p_Art As VerbraucherArt) As List(Of Double)
        Dim last As List(Of Double) = Nothing
        Last_W.TryGetValue(p_Art, last)
        Dim ergebnis As New List(Of Double)(p_Reihe.Count)
        For t As Integer = 0 To p_Reihe.Count - 1
            Dim anteilArt As Double = 0
            If last IsNot Nothing AndAlso t < last.Count AndAlso LastGesamt_W(t) > 0 Then anteilArt = last(t) / LastGesamt_W(t)
            ergebnis.Add(p_Reihe(t) * anteilArt)
        Next
        Return ergebnis
    End Function

    ''' <summary>
    ''' Sums only the first LastGesamt_W.Count values, so a longer profile does not add load beyond
    ''' the simulated steps.
    ''' </summary>
    Private Function SummeLast(p_Art As VerbraucherArt) As Double
        Dim last As List(Of Double) = Nothing
        If Not Last_W.TryGetValue(p_Art, last) Then Return 0
        Return last.Take(LastGesamt_W.Count).Sum()
    End Function

    Public Function getLeistungBezogenNetz_W(p_Art As VerbraucherArt) As List(Of Double)
        Return Anteil(Bezug_W, p_Art)
    End Function

    Public Function getLeistungBezogenNetzOhnePVSpeicher_W(p_Art As VerbraucherArt) As List(Of Double)
        Return Anteil(BezugOhnePVSpeicher_W, p_Art)
    End Function

    ''' <summary>Last, die vor Ort gedeckt wird (direkt aus PV und aus dem Speicher).</summary>
    Public Function getDirektVerbrauch_W(p_Art As VerbraucherArt) As List(Of Double)
        Return Anteil(Eigenversorgung_W, p_Art)
    End Function

    ''' <summary>Last, die ohne Speicher direkt aus PV gedeckt wird.</summary>
    Public Function getDirektVerbrauchOhnePVSpeicher_W(p_Art As VerbraucherArt) As List(Of Double)
        Return Anteil(Direkt_W, p_Art)
    End Function

    ''' <summary>Autarkiegrad: 1 - Netzbezug / Last der Verbraucherart (absolut).</summary>
    Public Function GetAutarkieGrad(p_Art As VerbraucherArt) As Double
        Dim last As Double = SummeLast(p_Art)
        If last <= 0 Then Return 0
        ' Both sums are in watts over the same steps, so the ratio equals the energy ratio. For
        ' example, a summed load of 10000 with 4000 from the grid gives 0.6.
        Return 1 - getLeistungBezogenNetz_W(p_Art).Sum() / last
    End Function

    Public Function GetAutarkieGradOhnePVSpeicher(p_Art As VerbraucherArt) As Double
        Dim last As Double = SummeLast(p_Art)
        If last <= 0 Then Return 0
        Return 1 - getLeistungBezogenNetzOhnePVSpeicher_W(p_Art).Sum() / last
    End Function

    ''' <summary>Eigenverbrauchsquote: vor Ort verbrauchter Anteil der Erzeugung (absolut).</summary>
    Public Function GetEigenverbrauchsQuote(p_Art As VerbraucherArt) As Double
        ' The denominator is the total generation, not a per-type share. The quotes of all types
        ' therefore add up to the overall quote. The numerator includes storage discharge, which
        ' also came from PV.
        Dim erzeugung As Double = Erzeugung_W.Sum()
        If erzeugung <= 0 Then Return 0
        Return getDirektVerbrauch_W(p_Art).Sum() / erzeugung
    End Function

    Public Function GetEigenverbrauchsQuoteOhnePVSpeicher(p_Art As VerbraucherArt) As Double
        Dim erzeugung As Double = Erzeugung_W.Sum()
        If erzeugung <= 0 Then Return 0
        Return getDirektVerbrauchOhnePVSpeicher_W(p_Art).Sum() / erzeugung
    End Function

    ''' <summary>Wird der Speicher an mindestens einem Tag mit dem PV-Überschuss voll (Energie zum Vollladen)?</summary>
    Public Function PVSpeicherKleinGenugFuerMaxLadbareEnergie(p_EnergieZumVollladen_Wh As Double) As Boolean
        ' An empty list gives False. Otherwise the check compares against the largest daily
        ' surplus energy.
        Return LadbareEnergieProTag_Wh.Count > 0 AndAlso p_EnergieZumVollladen_Wh <= LadbareEnergieProTag_Wh.Max()
    End Function

    ''' <summary>Wird der Speicher an mindestens einem Tag vom Fehlbetrag leer (entnehmbare Energie)?</summary>
    Public Function PVSpeicherKleinGenugFuerMaxEntLadbareEnergie(p_EntnehmbareEnergie_Wh As Double) As Boolean
        Return EntLadbareEnergieProTag_Wh.Count > 0 AndAlso p_EntnehmbareEnergie_Wh <= EntLadbareEnergieProTag_Wh.Max()
    End Function
End Class

''' <summary>
''' Simulation eines PV-Speichers gegen Erzeugungs- und Lastgang: Überschuss lädt, Fehlbetrag
''' entlädt (Leistungsgrenzen, Wirkungsgrade, Entladeschwelle, Entladegrenze); optional
''' Zwangsladung aus dem Netz und Eigenverbrauch des Speichers.
''' </summary>
Public Class AkkuSimulation
    ''' <summary>
    ''' Simuliere runs over as many steps as the shorter of this list and the total load series.
    ''' </summary>
    Private ReadOnly m_Erzeugung_W As List(Of Double)
    Private ReadOnly m_Lastprofil As Lastprofil.Lastprofil_Data
    Private ReadOnly m_Daten As AkkuTechnischeDaten
    ''' <summary>
    ''' Step length in hours. Simuliere uses 1 when this value is 0 or less.
    ''' </summary>
    Private ReadOnly m_StundenJeSchritt As Double
    Private ReadOnly m_Artikelnummer As String
    ''' <summary>
    ''' Fraction of usable capacity. Simuliere clamps it to 0..1 and applies it only when
    ''' VorladungMoeglich is set.
    ''' </summary>
    Private ReadOnly m_VorladungAbsolut As Double
    Private ReadOnly m_SpeicherVerlusteEinbeziehen As Boolean
    ''' <summary>
    ''' Each call to Simuliere replaces this with a new result. It stays Nothing until the first
    ''' run.
    ''' </summary>
    Private m_Ergebnis As AkkuSimulationErgebnis

    ''' <param name="p_Erzeugung_W">Erzeugung je Zeitschritt in W.</param>
    ''' <param name="p_ZeitschrittEinheitMinutenFaktor">Dauer eines Zeitschritts in Stunden.</param>
    ''' <param name="p_VorladungAbsolut">Ladezustand zu Beginn (Anteil der nutzbaren Kapazität).</param>
    Public Sub New(p_Erzeugung_W As List(Of Double), p_Lastprofil As Lastprofil.Lastprofil_Data, p_Daten As AkkuTechnischeDaten,
                   p_ZeitschrittEinheitMinutenFaktor As Double, p_Artikelnummer As String, p_VorladungAbsolut As Double,
                   p_SpeicherVerlusteEinbeziehen As Boolean)
        m_Erzeugung_W = p_Erzeugung_W
        m_Lastprofil = p_Lastprofil
        m_Daten = p_Daten
        m_StundenJeSchritt = p_ZeitschrittEinheitMinutenFaktor
        m_Artikelnummer = p_Artikelnummer
        m_VorladungAbsolut = p_VorladungAbsolut
        m_SpeicherVerlusteEinbeziehen = p_SpeicherVerlusteEinbeziehen
    End Sub

    ''' <summary>Ergebnis; Nothing, bis Simuliere gelaufen ist.</summary>
    Public Function GetErgebnis() As AkkuSimulationErgebnis
        Return m_Ergebnis
    End Function

    ''' <summary>
    ''' Each step splits generation into direct use, surplus and deficit. The step then charges,
    ''' discharges and draws standby power, checks for a full battery, records the series, and
    ''' closes a day block where one ends.
    ''' </summary>
    Public Sub Simuliere()
        Dim e As New AkkuSimulationErgebnis With {.AkkuArtikelnummer = m_Artikelnummer}
        ' Without a load profile the load is empty, so there are zero steps and the result has
        ' empty series.
        Dim last As List(Of Double) = If(m_Lastprofil Is Nothing, New List(Of Double), m_Lastprofil.getGesamtLastgang_W())
        Dim anzahl As Integer = Math.Min(If(m_Erzeugung_W Is Nothing, 0, m_Erzeugung_W.Count), last.Count)
        ' An empty array is used without a profile, so getLastgang_W is only called when the
        ' profile exists.
        For Each art As VerbraucherArt In If(m_Lastprofil Is Nothing, New VerbraucherArt() {}, [Enum].GetValues(GetType(VerbraucherArt)))
            e.Last_W(art) = m_Lastprofil.getLastgang_W(art)
        Next

        Dim dt As Double = If(m_StundenJeSchritt > 0, m_StundenJeSchritt, 1)
        Dim minimum As Double = m_Daten.Entladung_bis_Wh
        ' The upper bound is never below the lower bound, so nutzbar is 0 or more.
        Dim maximum As Double = Math.Max(minimum, m_Daten.Kapatzitaet_Wh)
        Dim nutzbar As Double = maximum - minimum
        Dim etaL As Double = m_Daten.WirkungsgradLadenAbsolut, etaE As Double = m_Daten.WirkungsgradEntLadenAbsolut
        Dim ladezustand As Double = minimum
        ' For example, a minimum of 1000 Wh, a capacity of 11000 Wh and a preload of 0.5 give a
        ' starting state of 1000 + 10000 × 0.5 = 6000 Wh.
        If m_Daten.VorladungMoeglich Then ladezustand += nutzbar * Math.Max(0, Math.Min(1, m_VorladungAbsolut))

        ' For example, dt = 0.25 gives 96 steps. Steps longer than 48 hours round to 0, which
        ' becomes 1.
        Dim schritteJeTag As Integer = Math.Max(1, CInt(Math.Round(24 / dt)))
        Dim ladbarTag As Double = 0, entladbarTag As Double = 0
        Dim entladen_Wh As Double = 0
        ' Starting as True makes the first discharge count as a partial cycle.
        Dim zuletztGeladen As Boolean = True
        Dim teilzyklenSeitVoll As Integer = 0, schritteSeitVoll As Integer = 0
        Dim zwangsladung As Boolean = False

        For t As Integer = 0 To anzahl - 1
            ' Negative inputs count as 0. For example, 3000 W of PV and a 1000 W load give direct
            ' use of 1000 W, a surplus of 2000 W and a deficit of 0.
            Dim pv As Double = Math.Max(0, m_Erzeugung_W(t))
            Dim l As Double = Math.Max(0, last(t))
            Dim direkt As Double = Math.Min(pv, l)
            Dim ueberschuss As Double = pv - direkt
            Dim fehlbetrag As Double = l - direkt
            Dim verlust As Double = 0
            Dim laden As Double = 0, entladen As Double = 0, zusatzBezug As Double = 0

            ladbarTag += ueberschuss * dt
            entladbarTag += fehlbetrag * dt

            ' Zwangsladung nach zu vielen Teilzyklen oder Tagen ohne Vollladung.
            If Not zwangsladung AndAlso nutzbar > 0 AndAlso
               ((m_Daten.TeilZyklenBisZwangsladung > 0 AndAlso teilzyklenSeitVoll >= m_Daten.TeilZyklenBisZwangsladung) OrElse
                (m_Daten.TageBisZwangsladung > 0 AndAlso schritteSeitVoll >= m_Daten.TageBisZwangsladung * schritteJeTag)) Then
                ' Once set, forced charging stays active across steps until the full check below
                ' clears it.
                zwangsladung = True
            End If

            If ueberschuss > 0 OrElse zwangsladung Then
                Dim grenze As Double = If(m_Daten.LeistungLadenDauer_W > 0, m_Daten.LeistungLadenDauer_W, Double.MaxValue)
                Dim angebot As Double = If(zwangsladung, grenze, ueberschuss)
                ' The last term is the power that exactly fills the battery. For example, 500 Wh
                ' of room with etaL = 0.95 and dt = 0.25 allows 2105 W. During forced charging
                ' without a power limit, the offer is Double.MaxValue, so only the room limits
                ' charging.
                laden = Math.Max(0, Math.Min(Math.Min(angebot, grenze), (maximum - ladezustand) / (etaL * dt)))
                ladezustand += laden * etaL * dt
                verlust += laden * (1 - etaL)
                ' Charging power beyond the PV surplus is drawn from the grid. This happens only
                ' during forced charging.
                If laden > ueberschuss Then zusatzBezug = laden - ueberschuss
                If laden > 0 Then zuletztGeladen = True
            End If

            ' The deficit must strictly exceed the threshold. No discharge takes place while
            ' forced charging is active.
            If fehlbetrag > 0 AndAlso Not zwangsladung AndAlso fehlbetrag > m_Daten.EntladeSchwelle_W Then
                Dim grenze As Double = If(m_Daten.LeistungEntLadenDauer_W > 0, m_Daten.LeistungEntLadenDauer_W, Double.MaxValue)
                ' The last term is the power that empties the battery down to the minimum. For
                ' example, 200 Wh above the minimum with etaE = 0.9 and dt = 0.25 allows 720 W.
                entladen = Math.Max(0, Math.Min(Math.Min(fehlbetrag, grenze), (ladezustand - minimum) * etaE / dt))
                If entladen > 0 Then
                    ladezustand -= entladen / etaE * dt
                    verlust += entladen * (1 / etaE - 1)
                    ' This counts the energy taken from the battery, including discharge losses.
                    ' GesamtZyclen is based on it.
                    entladen_Wh += entladen / etaE * dt
                    ' Only the first discharging step after any charge counts, so a run of
                    ' discharging steps is one partial cycle.
                    If zuletztGeladen Then
                        e.TeilZyclen += 1
                        teilzyklenSeitVoll += 1
                        zuletztGeladen = False
                    End If
                End If
            End If

            If m_SpeicherVerlusteEinbeziehen AndAlso m_Daten.Eigenverbrauch_W > 0 Then
                ' Standby energy comes from the battery only down to the minimum, and the grid
                ' covers the rest. For example, 20 W at dt = 0.25 needs 5 Wh. With 2 Wh available,
                ' the grid supplies 20 - 2 / 0.25 = 12 W. The full 20 W always counts as loss.
                Dim ausSpeicher As Double = Math.Min(m_Daten.Eigenverbrauch_W * dt, ladezustand - minimum)
                ladezustand -= Math.Max(0, ausSpeicher)
                zusatzBezug += m_Daten.Eigenverbrauch_W - Math.Max(0, ausSpeicher) / dt
                verlust += m_Daten.Eigenverbrauch_W
            End If

            ' The small tolerance lets a charge that reaches maximum after floating-point rounding
            ' still count as full.
            If ladezustand >= maximum - 0.000001 Then
                teilzyklenSeitVoll = 0
                schritteSeitVoll = 0
                zwangsladung = False
            Else
                ' This counts steps, which the forced-charge check compares against days × steps
                ' per day.
                schritteSeitVoll += 1
            End If

            e.Erzeugung_W.Add(pv)
            e.LastGesamt_W.Add(l)
            e.Direkt_W.Add(direkt)
            e.Eigenversorgung_W.Add(direkt + entladen)
            e.BezugOhnePVSpeicher_W.Add(fehlbetrag)
            ' The grid covers the deficit minus the discharge, plus grid charging and standby
            ' draw.
            e.Bezug_W.Add(fehlbetrag - entladen + zusatzBezug)
            e.LeistungEingespeisstNetzOhnePVSpeicher_W.Add(If(m_Daten.Netzparallel, ueberschuss, 0))
            ' Only the surplus that is not charged is fed in. Without grid-parallel operation it
            ' is curtailed and recorded as 0.
            e.LeistungEingespeisstNetz_W.Add(If(m_Daten.Netzparallel, Math.Max(0, ueberschuss - laden), 0))
            e.SpeicherVerluste_W.Add(verlust)

            ' Day blocks are counted in steps from the first step, not by calendar. A final
            ' partial block is still recorded.
            If (t + 1) Mod schritteJeTag = 0 OrElse t = anzahl - 1 Then
                e.LadbareEnergieProTag_Wh.Add(ladbarTag)
                e.EntLadbareEnergieProTag_Wh.Add(entladbarTag)
                ladbarTag = 0
                entladbarTag = 0
            End If
        Next

        ' For example, 50000 Wh discharged from 10000 Wh of usable capacity gives 5 full cycles.
        ' Without usable capacity the value is 0.
        e.GesamtZyclen = If(nutzbar > 0, entladen_Wh / nutzbar, 0)
        m_Ergebnis = e
    End Sub
End Class
