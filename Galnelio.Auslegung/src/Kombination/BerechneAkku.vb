' Picks, from a set of candidate storage batteries, the simulation that best meets a target
' autarky degree and the one that best meets a target self-consumption quota, then writes the
' chosen figures into a combination record. Berechne must run first: it hands the generation
' series, consumer load profile and batteries to BerechneAkkuErgebnisListe, keeps the simulation
' list it returns and scans that list once for each goal. The getters then read the stored picks
' and turn per-step watt series into kWh with the time-step factor. Both result getters write into
' the one Data instance given to the constructor, so the later call overwrites the fields set by
' the earlier one.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.Lastprofil

Namespace Kombination

    ''' <summary>
    ''' Picks are never reset, so a second call of Berechne ranks the new list against the picks
    ''' already held rather than starting afresh.
    ''' </summary>
    Public Class BerechneAkku
        ''' <summary>
        ''' Record filled by the result getters; it stays Nothing with the constructor that takes no
        ''' record, and then those getters and SchreibeDebugausgaben return early.
        ''' </summary>
        Private m_Kombination As Data
        Private m_ErzeugungsLasgang As List(Of Double)
        Private m_ListeAkku As List(Of IPvSpeicher)
        ''' <summary>
        ''' Time step in hours, the minutes divided by 60: 15-minute steps give 0.25, so summing a
        ''' watt series and multiplying by this factor gives watt hours.
        ''' </summary>
        Private m_ZeitschrittEinheitMinutenFaktor As Double
        Private m_LastgangVerbraucher As Lastprofil_Data
        ''' <summary>
        ''' Target quota; zero or below switches the ranking from approaching a target to simply
        ''' taking the largest value.
        ''' </summary>
        Private m_EigenVerbrauchsQuoteAbsolut As Double
        ''' <summary>
        ''' Target autarky degree, with the same zero-or-below rule as the quota target.
        ''' </summary>
        Private m_AutakieGradAbsolut As Double
        Private m_ErgebnisAutakieGrad As AkkuSimulation = Nothing
        Private m_ErgebnisEigenverbrauchsQuote As AkkuSimulation = Nothing
        ''' <summary>
        ''' All simulations from the last Berechne; Nothing before that, which makes
        ''' GetErgebnisListe return Nothing.
        ''' </summary>
        Private m_ErgebnisListe As List(Of AkkuSimulation) = Nothing
        Private m_MultiThread As Boolean
        ''' <summary>
        ''' This value and the next are not used here; they are only passed on to
        ''' BerechneAkkuErgebnisListe.
        ''' </summary>
        Private m_VorladungAbsolut As Double
        Private m_SpeicherVerlusteInBerechnungEinbeziehen As Boolean

        ''' <summary>
        ''' Nothing until Berechne runs, and still Nothing if no simulation fits.
        ''' </summary>
        Public ReadOnly Property ErgebnisAutakieGrad As AkkuSimulation
            Get
                Return m_ErgebnisAutakieGrad
            End Get
        End Property

        ''' <summary>
        ''' Same lifecycle as ErgebnisAutakieGrad; the first fitting simulation becomes both
        ''' results, so both properties may hold the same object.
        ''' </summary>
        Public ReadOnly Property ErgebnisEigenverbrauchsQuote As AkkuSimulation
            Get
                Return m_ErgebnisEigenverbrauchsQuote
            End Get
        End Property

        ''' <summary>
        ''' Variant without a combination record: picks are still computed, but every Data-returning
        ''' getter returns Nothing.
        ''' </summary>
        Public Sub New(p_ErzeugungsLasgang As List(Of Double), p_ListeAkku As List(Of IPvSpeicher), p_ZeitschrittEinheitMinuten As Double, p_LastgangVerbraucher As Lastprofil_Data, p_EigenVerbrauchsQuoteAbsolut As Double, p_AutakieGradAbsolut As Double, p_MultiThread As Boolean, p_VorladungAbsolut As Double, p_SpeicherVerlusteInBerechnungEinbeziehen As Boolean)
            m_Kombination = Nothing
            m_ErzeugungsLasgang = p_ErzeugungsLasgang
            m_ListeAkku = p_ListeAkku
            m_ZeitschrittEinheitMinutenFaktor = p_ZeitschrittEinheitMinuten / 60
            m_LastgangVerbraucher = p_LastgangVerbraucher
            m_EigenVerbrauchsQuoteAbsolut = p_EigenVerbrauchsQuoteAbsolut
            m_AutakieGradAbsolut = p_AutakieGradAbsolut
            m_MultiThread = p_MultiThread
            m_VorladungAbsolut = p_VorladungAbsolut
            m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen
        End Sub

        ''' <summary>
        ''' Single-battery variant: it wraps the one IPvSpeicher in a new list so the rest of the
        ''' class works on m_ListeAkku the same way.
        ''' </summary>
        Public Sub New(p_Kombination As Data, p_ErzeugungsLasgang As List(Of Double), p_ListeAkku As IPvSpeicher, p_ZeitschrittEinheitMinuten As Double, p_LastgangVerbraucher As Lastprofil_Data, p_EigenVerbrauchsQuoteAbsolut As Double, p_AutakieGradAbsolut As Double, p_MultiThread As Boolean, p_VorladungAbsolut As Double, p_SpeicherVerlusteInBerechnungEinbeziehen As Boolean)
            m_Kombination = p_Kombination
            m_ErzeugungsLasgang = p_ErzeugungsLasgang
            m_ListeAkku = New List(Of IPvSpeicher)
            m_ListeAkku.Add(p_ListeAkku)
            m_ZeitschrittEinheitMinutenFaktor = p_ZeitschrittEinheitMinuten / 60
            m_LastgangVerbraucher = p_LastgangVerbraucher
            m_EigenVerbrauchsQuoteAbsolut = p_EigenVerbrauchsQuoteAbsolut
            m_AutakieGradAbsolut = p_AutakieGradAbsolut
            m_MultiThread = p_MultiThread
            m_VorladungAbsolut = p_VorladungAbsolut
            m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen
        End Sub

        ''' <summary>
        ''' The caller's list is kept by reference, so later changes to it affect the article-number
        ''' lookups.
        ''' </summary>
        Public Sub New(p_Kombination As Data, p_ErzeugungsLasgang As List(Of Double), p_ListeAkku As List(Of IPvSpeicher), p_ZeitschrittEinheitMinuten As Double, p_LastgangVerbraucher As Lastprofil_Data, p_EigenVerbrauchsQuoteAbsolut As Double, p_AutakieGradAbsolut As Double, p_MultiThread As Boolean, p_VorladungAbsolut As Double, p_SpeicherVerlusteInBerechnungEinbeziehen As Boolean)
            m_Kombination = p_Kombination
            m_ErzeugungsLasgang = p_ErzeugungsLasgang
            m_ListeAkku = p_ListeAkku
            m_ZeitschrittEinheitMinutenFaktor = p_ZeitschrittEinheitMinuten / 60
            m_LastgangVerbraucher = p_LastgangVerbraucher
            m_EigenVerbrauchsQuoteAbsolut = p_EigenVerbrauchsQuoteAbsolut
            m_AutakieGradAbsolut = p_AutakieGradAbsolut
            m_MultiThread = p_MultiThread
            m_VorladungAbsolut = p_VorladungAbsolut
            m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen
        End Sub

        Public Sub Berechne()
            ' Gets the step factor in hours, not the raw minutes.
            Dim klasse As BerechneAkkuErgebnisListe = New BerechneAkkuErgebnisListe(m_ErzeugungsLasgang, m_ListeAkku, m_ZeitschrittEinheitMinutenFaktor, m_LastgangVerbraucher, m_MultiThread, m_VorladungAbsolut, m_SpeicherVerlusteInBerechnungEinbeziehen)
            klasse.Berechne()

            m_ErgebnisListe = klasse.GetErgebnisListeAkkuSimulation
            ' Ranks the returned simulations into the two picks.
            GetBesteErgebnisse(m_ErgebnisListe)
        End Sub

        Private Sub GetBesteErgebnisse(p_AkkuSimulationList As List(Of AkkuSimulation))
            ' A list without a fitting battery leaves both results as Nothing.
            For Each AkkuSimulation As AkkuSimulation In p_AkkuSimulationList
                ' Every simulation's article number must be in m_ListeAkku; otherwise the lookup
                ' returns Nothing and the next line throws a NullReferenceException.
                Dim k_Akku As IPvSpeicher = GetAkkuByArtikelnummer(AkkuSimulation.GetErgebnis.AkkuArtikelnummer)

                ' Usable energy is capacity minus the discharge limit; charging divides it by the
                ' efficiency and discharging multiplies it. For example 10000 Wh with a 1000 Wh
                ' limit and 0.95 efficiency gives 9000 / 0.95 ≈ 9474 Wh to charge and 9000 × 0.95
                ' = 8550 Wh to discharge.
                Dim LadenErfuellt As Boolean = AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) / k_Akku.WirkungsgradLadenAbsolut)
                Dim EntLadenErfuellt As Boolean = AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxEntLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) * k_Akku.WirkungsgradEntLadenAbsolut)

                Dim AkkuIstPassend As Boolean = LadenErfuellt AndAlso EntLadenErfuellt

                ' A discharge limit equal to the capacity leaves zero usable energy, and such a
                ' battery counts as fitting whatever the two checks said.
                If k_Akku.Entladung_bis_Wh = k_Akku.Kapatzitaet_Wh Then AkkuIstPassend = True

                ' The first fitting simulation seeds both picks, which keeps the current pick
                ' non-Nothing before the Set methods dereference it.
                If m_ErgebnisAutakieGrad Is Nothing AndAlso AkkuIstPassend Then
                    m_ErgebnisAutakieGrad = AkkuSimulation
                    m_ErgebnisEigenverbrauchsQuote = AkkuSimulation
                ElseIf AkkuIstPassend Then
                    ' Ranking always uses VerbraucherArt.Sonstige, whatever key the getters are
                    ' later called with.
                    SetBestesErgebnisAutakieGrad(AkkuSimulation, VerbraucherArt.Sonstige)
                    SetBestesErgebnisEigenVerbrauchsQuote(AkkuSimulation, VerbraucherArt.Sonstige)
                End If
            Next
        End Sub

        Private Sub SetBestesErgebnisEigenVerbrauchsQuote(p_AkkuSimulation As AkkuSimulation, p_key As VerbraucherArt)
            Dim k_Akku As IPvSpeicher
            Dim LadenErfuellt As Boolean
            Dim EntLadenErfuellt As Boolean
            Dim AkkuIstPassend As Boolean

            ' Fitness is recomputed from the two checks alone, without the equal-capacity rule
            ' applied in GetBesteErgebnisse.
            k_Akku = GetAkkuByArtikelnummer(p_AkkuSimulation.GetErgebnis.AkkuArtikelnummer)

            LadenErfuellt = p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) / k_Akku.WirkungsgradLadenAbsolut)
            EntLadenErfuellt = p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxEntLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) * k_Akku.WirkungsgradEntLadenAbsolut)

            AkkuIstPassend = LadenErfuellt AndAlso EntLadenErfuellt

            ' Maximise branch: a candidate replaces the pick only when its absolute quota is
            ' strictly larger, so on ties the earlier one in the list stays.
            If m_EigenVerbrauchsQuoteAbsolut <= 0 Then
                If (Math.Abs(m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetEigenverbrauchsQuote(p_key)) < Math.Abs(p_AkkuSimulation.GetErgebnis.GetEigenverbrauchsQuote(p_key))) AndAlso AkkuIstPassend Then
                    m_ErgebnisEigenverbrauchsQuote = p_AkkuSimulation
                End If
            ElseIf (Math.Abs(m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetEigenverbrauchsQuote(p_key) - m_EigenVerbrauchsQuoteAbsolut) > Math.Abs(p_AkkuSimulation.GetErgebnis.GetEigenverbrauchsQuote(p_key) - m_EigenVerbrauchsQuoteAbsolut)) AndAlso AkkuIstPassend Then
                ' Closest to the target wins, and only when strictly closer. With a target of 0.6
                ' and a current 0.5 (distance 0.1), a candidate at 0.65 (distance 0.05) replaces
                ' it; an equal distance keeps the current pick.
                m_ErgebnisEigenverbrauchsQuote = p_AkkuSimulation
            End If
        End Sub

        ''' <summary>
        ''' Same ranking as SetBestesErgebnisEigenVerbrauchsQuote, but measured by GetAutarkieGrad
        ''' against m_AutakieGradAbsolut.
        ''' </summary>
        Private Sub SetBestesErgebnisAutakieGrad(p_AkkuSimulation As AkkuSimulation, p_key As VerbraucherArt)
            Dim k_Akku As IPvSpeicher
            Dim LadenErfuellt As Boolean
            Dim EntLadenErfuellt As Boolean
            Dim AkkuIstPassend As Boolean

            k_Akku = GetAkkuByArtikelnummer(p_AkkuSimulation.GetErgebnis.AkkuArtikelnummer)

            LadenErfuellt = p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) / k_Akku.WirkungsgradLadenAbsolut)
            EntLadenErfuellt = p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxEntLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) * k_Akku.WirkungsgradEntLadenAbsolut)

            AkkuIstPassend = LadenErfuellt AndAlso EntLadenErfuellt

            ' With no positive target the largest absolute autarky degree wins, and ties keep the
            ' earlier simulation.
            If m_AutakieGradAbsolut <= 0 Then
                If (Math.Abs(m_ErgebnisAutakieGrad.GetErgebnis.GetAutarkieGrad(p_key)) < Math.Abs(p_AkkuSimulation.GetErgebnis.GetAutarkieGrad(p_key))) AndAlso AkkuIstPassend Then
                    m_ErgebnisAutakieGrad = p_AkkuSimulation
                End If
            ElseIf (Math.Abs(m_ErgebnisAutakieGrad.GetErgebnis.GetAutarkieGrad(p_key) - m_AutakieGradAbsolut) > Math.Abs(p_AkkuSimulation.GetErgebnis.GetAutarkieGrad(p_key) - m_AutakieGradAbsolut)) AndAlso AkkuIstPassend Then
                ' Replaced only when strictly nearer to the target degree.
                m_ErgebnisAutakieGrad = p_AkkuSimulation
            End If
        End Sub

        ''' <summary>
        ''' Returns the first battery in list order with that article number, or Nothing when none
        ''' matches; later duplicates are ignored.
        ''' </summary>
        Private Function GetAkkuByArtikelnummer(p_Artikelnummer As String) As IPvSpeicher
            Dim k_Akku2 As IPvSpeicher
            Dim FilteredList = From k_Akku As IPvSpeicher In m_ListeAkku
                               Where k_Akku.Artikelnummer = p_Artikelnummer

            For Each k_Akku2 In FilteredList
                Return k_Akku2
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Prints one value per line to the console for a single simulation; nothing is returned or
        ''' stored.
        ''' </summary>
        Public Sub SchreibeDebugausgaben(p_AkkuSimulation As AkkuSimulation, p_key As VerbraucherArt)
            Dim Text As String

            If m_Kombination Is Nothing Then Exit Sub
            If p_AkkuSimulation Is Nothing Then Exit Sub

            ' PV power in kW and battery capacity in kWh; the ratios on the following lines are
            ' scaled to percent.
            Text = (m_Kombination.getGesamtPVLeistung_W(False) / 1000) & vbNewLine
            Text = Text & (GetAkkuByArtikelnummer(p_AkkuSimulation.GetErgebnis.AkkuArtikelnummer).Kapatzitaet_Wh / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.GetAutarkieGrad(p_key) * 100) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.GetEigenverbrauchsQuote(p_key) * 100) & vbNewLine
            ' Energies are watt sums times the hour factor divided by 1000, giving kWh.
            Text = Text & (p_AkkuSimulation.GetErgebnis.LeistungEingespeisstNetz_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.getLeistungBezogenNetz_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.getDirektVerbrauch_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.getDirektVerbrauchOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.GetEigenverbrauchsQuoteOhnePVSpeicher(p_key) * 100) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.GetAutarkieGradOhnePVSpeicher(p_key) * 100) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.LeistungEingespeisstNetzOhnePVSpeicher_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.getLeistungBezogenNetzOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000) & vbNewLine
            Text = Text & p_AkkuSimulation.GetErgebnis.GesamtZyclen & vbNewLine
            Text = Text & p_AkkuSimulation.GetErgebnis.TeilZyclen & vbNewLine
            ' Full cycles divided by half the partial-cycle count.
            Text = Text & (p_AkkuSimulation.GetErgebnis.GesamtZyclen / (p_AkkuSimulation.GetErgebnis.TeilZyclen / 2)) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.LadbareEnergieProTag_Wh.Max / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.LadbareEnergieProTag_Wh.Min / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.EntLadbareEnergieProTag_Wh.Max / 1000) & vbNewLine
            Text = Text & (p_AkkuSimulation.GetErgebnis.EntLadbareEnergieProTag_Wh.Min / 1000) & vbNewLine

            Dim k_Akku As IPvSpeicher = GetAkkuByArtikelnummer(p_AkkuSimulation.GetErgebnis.AkkuArtikelnummer)

            ' Prints the two fit checks as True or False, using the same thresholds as the
            ' ranking.
            Text = Text & p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) / k_Akku.WirkungsgradLadenAbsolut).ToString & vbNewLine
            Text = Text & p_AkkuSimulation.GetErgebnis.PVSpeicherKleinGenugFuerMaxEntLadbareEnergie((k_Akku.Kapatzitaet_Wh - k_Akku.Entladung_bis_Wh) * k_Akku.WirkungsgradEntLadenAbsolut).ToString & vbNewLine

            Console.WriteLine(Text)
        End Sub

        Public Function GetErgebnisAutakieGrad(p_key As VerbraucherArt) As Data
            ' Returns Nothing when no Kombination was passed in, or when Berechne has not run or
            ' found no fitting simulation.
            If m_Kombination Is Nothing Then Return Nothing
            If m_ErgebnisAutakieGrad Is Nothing Then Return Nothing

            ' The chosen battery is looked up again by article number in m_ListeAkku.
            m_Kombination.PVSpeicher = DirectCast(GetAkkuByArtikelnummer(m_ErgebnisAutakieGrad.GetErgebnis.AkkuArtikelnummer), IPvSpeicher)

            ' Values are read for the given key, while the pick itself was ranked with Sonstige;
            ' another key reports this same simulation's figures without reranking.
            m_Kombination.AutakieGrad_Absolut = m_ErgebnisAutakieGrad.GetErgebnis.GetAutarkieGrad(p_key)
            m_Kombination.EigenverbrauchsQuote_Absolut = m_ErgebnisAutakieGrad.GetErgebnis.GetEigenverbrauchsQuote(p_key)

            ' Conversion example: four 15-minute steps of 1000 W give 4000 × 0.25 / 1000 = 1 kWh.
            ' Feed-in takes no key.
            m_Kombination.EingespeistNetz_kWh = m_ErgebnisAutakieGrad.GetErgebnis.LeistungEingespeisstNetz_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.BezogenNetz_kWh = m_ErgebnisAutakieGrad.GetErgebnis.getLeistungBezogenNetz_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.DirektVerbrauch_kWh = m_ErgebnisAutakieGrad.GetErgebnis.getDirektVerbrauch_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.DirektVerbrauchOhnePVSpeicher_kWh = m_ErgebnisAutakieGrad.GetErgebnis.getDirektVerbrauchOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            m_Kombination.GesamtZyklen = m_ErgebnisAutakieGrad.GetErgebnis.GesamtZyclen

            m_Kombination.EigenverbrauchsQuoteOhnePVSpeicher_Absolut = m_ErgebnisAutakieGrad.GetErgebnis.GetEigenverbrauchsQuoteOhnePVSpeicher(p_key)
            m_Kombination.AutakieGradOhnePVSpeicher_Absolut = m_ErgebnisAutakieGrad.GetErgebnis.GetAutarkieGradOhnePVSpeicher(p_key)

            m_Kombination.TeilZyklen = m_ErgebnisAutakieGrad.GetErgebnis.TeilZyclen

            m_Kombination.EingespeisstNetzOhnePVSpeicher_kWh = m_ErgebnisAutakieGrad.GetErgebnis.LeistungEingespeisstNetzOhnePVSpeicher_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.BezogenNetzOhnePVSpeicher_kWh = m_ErgebnisAutakieGrad.GetErgebnis.getLeistungBezogenNetzOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            ' Storage losses are converted the same way, from a per-step watt series to kWh.
            m_Kombination.SpeicherVerluste_kWh = m_ErgebnisAutakieGrad.GetErgebnis.SpeicherVerluste_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            ' Returns the record passed to the constructor, not a copy, so callers holding it see
            ' these writes.
            Return m_Kombination

        End Function

        ''' <summary>
        ''' Fills the same fields as GetErgebnisAutakieGrad, from the quota pick instead, and
        ''' overwrites whatever that call wrote.
        ''' </summary>
        Public Function GetErgebnisEigenverbrauchsQuote(p_key As VerbraucherArt) As Data
            If m_Kombination Is Nothing Then Return Nothing
            If m_ErgebnisEigenverbrauchsQuote Is Nothing Then Return Nothing

            ' The battery for the quota pick is found again by article number, as in the autarky
            ' getter.
            m_Kombination.PVSpeicher = DirectCast(GetAkkuByArtikelnummer(m_ErgebnisEigenverbrauchsQuote.GetErgebnis.AkkuArtikelnummer), IPvSpeicher)

            m_Kombination.AutakieGrad_Absolut = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetAutarkieGrad(p_key)
            m_Kombination.EigenverbrauchsQuote_Absolut = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetEigenverbrauchsQuote(p_key)

            m_Kombination.EingespeistNetz_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.LeistungEingespeisstNetz_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.BezogenNetz_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.getLeistungBezogenNetz_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.DirektVerbrauch_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.getDirektVerbrauch_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.DirektVerbrauchOhnePVSpeicher_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.getDirektVerbrauchOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            m_Kombination.GesamtZyklen = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GesamtZyclen

            m_Kombination.EigenverbrauchsQuoteOhnePVSpeicher_Absolut = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetEigenverbrauchsQuoteOhnePVSpeicher(p_key)
            m_Kombination.AutakieGradOhnePVSpeicher_Absolut = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.GetAutarkieGradOhnePVSpeicher(p_key)

            m_Kombination.TeilZyklen = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.TeilZyclen

            m_Kombination.EingespeisstNetzOhnePVSpeicher_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.LeistungEingespeisstNetzOhnePVSpeicher_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
            m_Kombination.BezogenNetzOhnePVSpeicher_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.getLeistungBezogenNetzOhnePVSpeicher_W(p_key).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            ' Storage losses in kWh for the quota pick, converted like the other energies.
            m_Kombination.SpeicherVerluste_kWh = m_ErgebnisEigenverbrauchsQuote.GetErgebnis.SpeicherVerluste_W.Sum * m_ZeitschrittEinheitMinutenFaktor / 1000

            Return m_Kombination

        End Function

        ''' <summary>
        ''' Nothing before Berechne has run.
        ''' </summary>
        Public Function GetErgebnisListeAkkuSimulation() As List(Of AkkuSimulation)
            Return m_ErgebnisListe
        End Function

        ''' <summary>
        ''' Returns Nothing without a record or before Berechne; otherwise it hands the batteries,
        ''' hour factor, all simulations and the record to GetKombinationsListeMitAkku.
        ''' </summary>
        Public Function GetErgebnisListe(p_key As VerbraucherArt) As List(Of Data)
            If m_Kombination Is Nothing Then Return Nothing
            If m_ErgebnisListe Is Nothing Then Return Nothing

            Dim BerechneListeNachEv As GetKombinationsListeMitAkku = New GetKombinationsListeMitAkku(m_ListeAkku, m_ZeitschrittEinheitMinutenFaktor, m_ErgebnisListe, m_Kombination)

            BerechneListeNachEv.Berechne(p_key)

            ' The list comes from the helper as it is, built for the given key.
            Return BerechneListeNachEv.GetErgebnisListeAkkuSimulation

        End Function

    End Class
End Namespace
