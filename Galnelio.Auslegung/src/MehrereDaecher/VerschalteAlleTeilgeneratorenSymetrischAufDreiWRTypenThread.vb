' Searches for layouts that cover several roofs with copies of exactly three interconnection
' variants (Verschaltung), so that each roof's modules are split among them. Berechne builds a key
' from the roof IDs, fetches the candidates for that roof set from a SkalierungsVerwaltung and
' runs the search. Ergebnis returns the DataList that the search fills. For each candidate that
' fits every roof, the search lowers its count from the maximum, tries a second candidate with a
' close power ratio (also counted down) and asks AllgemeineMethoden for a third variant that takes
' the remaining modules. Counters limit the work and the number of results, and the shared cancel
' object is polled between first candidates.
Namespace MehrereDaecher
  Public Class VerschalteAlleTeilgeneratorenSymetrischAufDreiWRTypenThread
    Implements IHochskallieren

#Region "ATTRIBUTE"

    ''' <summary>
    ''' Roofs to be covered; their order fixes the lookup key and the index order of every per-roof
    ''' loop below.
    ''' </summary>
    Private ReadOnly m_ListeDachInfo As List(Of UebergabeParameter.DachInfo)
    Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean
    Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
    ''' <summary>
    ''' Largest allowed absolute gap between the first candidate's power ratio and a partner's
    ''' ratio, in the units returned by getLeistungsverhaeltnis_prozent.
    ''' </summary>
    Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
    ''' <summary>
    ''' Forwarded to every getLeistungsverhaeltnis_prozent call and to the third-partner search, so
    ''' all compared ratios use the same shift.
    ''' </summary>
    Private ReadOnly m_VerschiebungsFaktor As Double
    ''' <summary>
    ''' Once this many combinations have been added, the search method returns at once.
    ''' </summary>
    Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
    ''' <summary>
    ''' Fraction by which a count may fall below its maximum; 0.2 lets a maximum of 5 drop only to 4
    ''' (see the threshold in the search method).
    ''' </summary>
    Private ReadOnly m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
    ''' <summary>
    ''' Shared limit for two counters: tried second-candidate counts (checked once per first
    ''' candidate) and steps of the first candidate's count.
    ''' </summary>
    Private ReadOnly m_MaxAnazahlSchleifendurchlaeufe As Integer
    Private ReadOnly m_AuslegungCancel As UebergabeParameter.AuslegungCancel


    ''' <summary>
    ''' Created empty in the constructor and only appended to, so Ergebnis never returns Nothing.
    ''' </summary>
    Private m_Ergebnis As Kombination.DataList
    Private m_SkV As SkalierungsVerwaltung
    ''' <summary>
    ''' Full candidate list for this roof set; each partner pass filters from it rather than from
    ''' the first-candidate survivors.
    ''' </summary>
    Private m_ListeVonVerschaltungenMitAllenDaechern As List(Of Verschaltung)
    Private m_AllgemeineMethoden As AllgemeineMethoden
    Private m_AuslegungsVariantenDic As Dictionary(Of String, Galnelio.Auslegung.[Enum].AuslegungsVariante)


#End Region

    Public Sub New(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo),
                   ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                   ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                   ByVal p_Verschaltungsliste As List(Of Verschaltung),
                   ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                   ByVal p_VerschiebungsFaktor As Double,
                   ByVal p_AnzahlKombinationenProFunktion As Integer,
                   ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                   ByVal p_MaxAnazahlSchleifendurchlaeufe As Integer,
                   ByVal p_AuslegungCancel As UebergabeParameter.AuslegungCancel,
                   ByVal p_AuslegungsVariantenDic As Dictionary(Of String, Galnelio.Auslegung.[Enum].AuslegungsVariante))


      m_ListeDachInfo = p_ListeDachInfo
      m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
      m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
      m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
      m_VerschiebungsFaktor = p_VerschiebungsFaktor
      m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
      m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
      m_MaxAnazahlSchleifendurchlaeufe = p_MaxAnazahlSchleifendurchlaeufe
      m_AuslegungCancel = p_AuslegungCancel

      ' The candidate pool is wrapped here; Berechne later asks it only for the list that matches
      ' the exact roof key.
      m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)

      m_Ergebnis = New Kombination.DataList
      m_AllgemeineMethoden = New AllgemeineMethoden
      m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
    End Sub

    Public Sub Berechne() Implements IHochskallieren.Berechne

      Dim l_Loop As Integer
      Dim l_TeilProblem As String = String.Empty

      ' The key depends on list order, so the same roofs in a different order give a different
      ' key.
      For l_Loop = 0 To m_ListeDachInfo.Count - 1

        ' Lookup key: roof IDs in list order joined by ";", with no trailing ";". IDs 3 and 7 give
        ' "3;7".
        If (l_Loop <> m_ListeDachInfo.Count - 1) Then
          l_TeilProblem = l_TeilProblem & CStr(m_ListeDachInfo(l_Loop).DachID) & ";"
        Else
          l_TeilProblem = l_TeilProblem & CStr(m_ListeDachInfo(l_Loop).DachID)
        End If

      Next l_Loop

      ' A missing or empty list for the key means no layout can be built, so the search is skipped
      ' and the result stays empty.
      m_ListeVonVerschaltungenMitAllenDaechern = Me.m_SkV.getVerschaltungsliste(l_TeilProblem)

      If (m_ListeVonVerschaltungenMitAllenDaechern Is Nothing) Then
        Exit Sub
      End If

      If (m_ListeVonVerschaltungenMitAllenDaechern.Count = 0) Then
        Exit Sub
      End If

      Dim l_startZeit As DateTime = Date.Now

      Me.VerschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen()

      Dim l_EndZeit As DateTime = Date.Now

      Dim l_span As TimeSpan = l_EndZeit - l_startZeit

      Dim l_AnzahlKombinationen As Integer = 0

      If (m_Ergebnis Is Nothing) Then
        Exit Sub
      End If

      If (m_Ergebnis.getKombinationen Is Nothing) Then
        Exit Sub
      End If

      l_AnzahlKombinationen = m_Ergebnis.getKombinationen.Count

    End Sub

    ''' <summary>
    ''' Adds combinations of first candidate × count, second × count and third × count to
    ''' m_Ergebnis; at most one combination is kept per first candidate.
    ''' </summary>
    Private Sub VerschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen()

      ' Lower-bound factor for both descending count loops; with a 0.2 deviation it is 0.8.
      Dim p_MaximaleDifferenzZwischenLeistungsverhaeltnissen_prozentObereSchwelle As Double = 1 - m_ProzentualeAbweichungEinzelnerVerschaltungen

      Dim l_AnzahlKombinationen As Integer = 0

      ' Per first candidate, this is set to the highest count of that candidate that fits on every
      ' roof.
      Dim l_schleifenZaehler2 As Integer = -1

      Dim p_ListeVerschaltungsUberlebende As List(Of Verschaltung) = m_ListeVonVerschaltungenMitAllenDaechern

      Dim l_Index_Int As Integer = 0

      Dim l_KombinationGefunden As Boolean = False

      ' Never reset, so it caps the total number of first-candidate count steps across the whole
      ' search.
      Dim l_SchleifenZaehlerSkalierungsFaktor_int As Integer = 0

      Dim l_AnzahlGepruefteVerschaltungen As Integer = 0

      ' Keeps only candidates with at least one module on every roof and no more modules on any
      ' roof than that roof has; an empty result ends the search.
      For l_Index_Int = 0 To m_ListeDachInfo.Count - 1

        If (p_ListeVerschaltungsUberlebende IsNot Nothing) Then
          ' ToList runs the filter at once, so the lambda uses the current roof index.
          p_ListeVerschaltungsUberlebende = p_ListeVerschaltungsUberlebende.Where(Function(bal) bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_Index_Int).DachID) > 0 AndAlso CInt(Math.Floor(m_ListeDachInfo(l_Index_Int).AnzahlModule / bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_Index_Int).DachID))) > 0).ToList
        End If

        If (p_ListeVerschaltungsUberlebende Is Nothing) Then
          Exit Sub
        End If

        If (p_ListeVerschaltungsUberlebende.Count = 0) Then
          Exit Sub
        End If

      Next

      ' Counts every tried second-candidate count; it is checked only here at the top of each
      ' first candidate, so one candidate can exceed the limit before the stop.
      Dim l_SchleifenDurchlauf As Integer = 0

      For Each itemWR As Verschaltung In p_ListeVerschaltungsUberlebende

        If (l_SchleifenDurchlauf > m_MaxAnazahlSchleifendurchlaeufe) Then
          Exit Sub
        End If

        If (m_AuslegungCancel.Cancel()) Then Exit Sub

        l_schleifenZaehler2 = -1

        ' Minimum over roofs of floor(roof modules / modules of this candidate on the roof); roofs
        ' of 100 and 50 with 20 and 15 modules per copy give min(5, 3) = 3.
        For itemGeneratorMaster As Integer = 0 To m_ListeDachInfo.Count - 1

          Dim l_AnzahlModuleDesAktellenGeneratorenInDerAktuellenVerschaltung_int As Integer = itemWR.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(itemGeneratorMaster).DachID)

          ' The divisor is above zero because the survivor filter required modules on every roof.
          Dim l_maxVorkommenGENInWR_int As Integer = CInt(Math.Floor(m_ListeDachInfo(itemGeneratorMaster).AnzahlModule / l_AnzahlModuleDesAktellenGeneratorenInDerAktuellenVerschaltung_int))

          If (l_schleifenZaehler2 < 0) OrElse (l_schleifenZaehler2 > l_maxVorkommenGENInWR_int) Then
            l_schleifenZaehler2 = l_maxVorkommenGENInWR_int
          End If

        Next

        If (l_schleifenZaehler2 > 0) Then

          ' Reference ratio that every partner must match within the allowed gap.
          Dim l_LeistungsverhaeltnisWR As Double = itemWR.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)
          l_Index_Int = 0
          Dim l_WRTyp As String = itemWR.Wechselrichter.Typ
          Dim l_WRHersteller As String = itemWR.Wechselrichter.Hersteller

          ' Partner passes of falling strictness: 1 needs the same inverter type, 2 the same
          ' manufacturer, 3 any inverter. The first pass that yields a combination ends the
          ' passes.
          For l_schleifenindex2 As Integer = 1 To 3

            Dim p_TempVerschaltungsuberlebende As List(Of Verschaltung)
            p_TempVerschaltungsuberlebende = m_ListeVonVerschaltungenMitAllenDaechern

            ' Re-applying the filter per roof means a partner must have modules on every roof; an
            ' empty list stops early.
            For l_Index_Int = 0 To m_ListeDachInfo.Count - 1

              Select Case l_schleifenindex2
                Case 1
                  If (p_TempVerschaltungsuberlebende IsNot Nothing) Then
                    p_TempVerschaltungsuberlebende = p_TempVerschaltungsuberlebende.Where(Function(bal) Math.Abs(l_LeistungsverhaeltnisWR - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_Index_Int).DachID) > 0 AndAlso bal.Wechselrichter.Typ = l_WRTyp).ToList
                  End If

                Case 2
                  If (p_TempVerschaltungsuberlebende IsNot Nothing) Then
                    p_TempVerschaltungsuberlebende = p_TempVerschaltungsuberlebende.Where(Function(bal) Math.Abs(l_LeistungsverhaeltnisWR - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_Index_Int).DachID) > 0 AndAlso bal.Wechselrichter.Hersteller = l_WRHersteller).ToList
                  End If

                Case 3
                  If (p_TempVerschaltungsuberlebende IsNot Nothing) Then
                    p_TempVerschaltungsuberlebende = p_TempVerschaltungsuberlebende.Where(Function(bal) Math.Abs(l_LeistungsverhaeltnisWR - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_Index_Int).DachID) > 0).ToList
                  End If

              End Select

              If (p_TempVerschaltungsuberlebende Is Nothing OrElse p_TempVerschaltungsuberlebende.Count = 0) Then
                Exit For
              End If

            Next

            If (p_TempVerschaltungsuberlebende IsNot Nothing AndAlso p_TempVerschaltungsuberlebende.Count <> 0) Then

              ' CInt rounds to the nearest integer; a maximum of 5 with factor 0.8 gives 4, so
              ' counts 5 and 4 are tried. A result of 0 is raised to 1 so that count 0 is never
              ' tried.
              Dim l_anzahl_WR_skalierungsschleife As Integer = CInt(l_schleifenZaehler2 * p_MaximaleDifferenzZwischenLeistungsverhaeltnissen_prozentObereSchwelle)

              If (l_anzahl_WR_skalierungsschleife = 0) Then
                l_anzahl_WR_skalierungsschleife = 1
              End If

              For l_AnzahlWR As Integer = l_schleifenZaehler2 To l_anzahl_WR_skalierungsschleife Step -1

                ' This counter leaves only the count loop; the next pass then adds one step and
                ' leaves again.
                l_SchleifenZaehlerSkalierungsFaktor_int = l_SchleifenZaehlerSkalierungsFaktor_int + 1

                If (l_SchleifenZaehlerSkalierungsFaktor_int > m_MaxAnazahlSchleifendurchlaeufe) Then
                  Exit For
                End If

                For Each itemNeuerGenerator As Verschaltung In p_TempVerschaltungsuberlebende

                  Dim l_alleGeneratorenPassen As Boolean = True

                  Dim l_RestAnzahlen As New List(Of Integer)

                  ' Modules left per roof after l_AnzahlWR copies of the first candidate; every
                  ' roof must keep at least one module for the two partners, else this candidate
                  ' is skipped.
                  For l_IndexDach As Integer = 0 To m_ListeDachInfo.Count - 1

                    Dim l_AnzahlModuleWR As Integer = itemWR.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_IndexDach).DachID) * l_AnzahlWR

                    Dim l_RestAnzahl As Integer = m_ListeDachInfo(l_IndexDach).AnzahlModule - l_AnzahlModuleWR

                    If (l_RestAnzahl > 0) Then
                      l_RestAnzahlen.Add(l_RestAnzahl)
                    Else
                      l_alleGeneratorenPassen = False
                      l_RestAnzahlen = New List(Of Integer)
                      Exit For
                    End If

                  Next

                  If (l_alleGeneratorenPassen) Then

                    Dim l_haeufigkeitLangsterGeneratorenAufWR As Integer = -1

                    ' Highest count of the second candidate that fits into every roof's remainder:
                    ' minimum of floor(rest / its modules on that roof).
                    For l_IndexRest As Integer = 0 To l_RestAnzahlen.Count - 1

                      Dim l_AnzahlModuleNeuerGenerator As Integer = itemNeuerGenerator.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_IndexRest).DachID)

                      ' A zero quotient means not even one copy fits on this roof, so the second
                      ' candidate is dropped.
                      Dim l_Verhaeltnis As Integer = CInt(Math.Floor(l_RestAnzahlen(l_IndexRest) / l_AnzahlModuleNeuerGenerator))

                      If (l_Verhaeltnis = 0) Then
                        l_alleGeneratorenPassen = False
                        Exit For
                      End If

                      If (l_haeufigkeitLangsterGeneratorenAufWR < 0) OrElse (l_haeufigkeitLangsterGeneratorenAufWR > l_Verhaeltnis) Then
                        l_haeufigkeitLangsterGeneratorenAufWR = l_Verhaeltnis
                      End If

                    Next

                    If (l_alleGeneratorenPassen) Then

                      ' Same rounding and minimum of 1 as for the first candidate's count.
                      Dim l_untereGrenzeNeuerGenerator As Integer = CInt(l_haeufigkeitLangsterGeneratorenAufWR * p_MaximaleDifferenzZwischenLeistungsverhaeltnissen_prozentObereSchwelle)

                      If (l_untereGrenzeNeuerGenerator = 0) Then
                        l_untereGrenzeNeuerGenerator = 1
                      End If

                      For l_AnzahlNeuerGenerator As Integer = l_haeufigkeitLangsterGeneratorenAufWR To l_untereGrenzeNeuerGenerator Step -1

                        ' Each tried count of the second candidate adds to the limit checked at
                        ' the top of the outer loop.
                        l_SchleifenDurchlauf = l_SchleifenDurchlauf + 1

                        l_AnzahlGepruefteVerschaltungen = l_AnzahlGepruefteVerschaltungen + 1

                        Dim l_restPasst As Boolean = True

                        Dim l_KalledeLiscte As New List(Of Integer)

                        ' After the second candidate's copies, every roof must still keep a
                        ' positive remainder, which the third variant must take.
                        For l_IndexRest2 As Integer = 0 To l_RestAnzahlen.Count - 1

                          Dim l_AnzahlModuleNeuerGeneratorGesamt As Integer = itemNeuerGenerator.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_IndexRest2).DachID) * l_AnzahlNeuerGenerator

                          Dim l_Rest As Integer = l_RestAnzahlen(l_IndexRest2) - l_AnzahlModuleNeuerGeneratorGesamt

                          If (l_Rest > 0) Then
                            l_KalledeLiscte.Add(l_Rest)
                          Else
                            l_restPasst = False
                            l_KalledeLiscte = New List(Of Integer)
                            Exit For
                          End If

                        Next

                        If (l_restPasst) Then

                          ' Looks for the third variant among the current pass's partners, giving
                          ' it the remainders, the first count, the reference ratio, the allowed
                          ' gap, the shift and the inverter type and manufacturer.
                          Dim l_xprozentPassendeVerschaltung As Verschaltung = Me.m_AllgemeineMethoden.findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(p_TempVerschaltungsuberlebende, m_ListeDachInfo, l_KalledeLiscte, l_AnzahlWR, l_LeistungsverhaeltnisWR, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, itemWR.Wechselrichter.Typ, itemWR.Wechselrichter.Hersteller)

                          If (l_xprozentPassendeVerschaltung IsNot Nothing) Then

                            Dim l_Generatoranzahlverhaeltnis As Integer = -1

                            ' The third variant's count is remainder / its modules per roof, and
                            ' it must be the same on every roof; remainders 30 and 20 with 10 and
                            ' 5 modules give 3 and 4, so the combination is rejected.
                            For l_IndexRest3 As Integer = 0 To l_KalledeLiscte.Count - 1

                              Dim AnzahlModuleVomeWRTeilgeneratorImGeneratorMaster As Integer = l_xprozentPassendeVerschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_IndexRest3).DachID)

                              ' CInt rounds, so 29/10 and 30/10 both give 3 and are treated as
                              ' equal.
                              Dim l_VerhaeltnisDerAnzahlModule As Integer = CInt(l_KalledeLiscte(l_IndexRest3) / AnzahlModuleVomeWRTeilgeneratorImGeneratorMaster)

                              If (l_Generatoranzahlverhaeltnis >= 0) Then
                                If (l_Generatoranzahlverhaeltnis <> l_VerhaeltnisDerAnzahlModule) Then
                                  l_restPasst = False
                                  Exit For
                                End If
                              Else
                                l_Generatoranzahlverhaeltnis = l_VerhaeltnisDerAnzahlModule
                              End If

                            Next

                            If (l_restPasst) Then

                              ' Counts the copies whose inverter maps to the KostalBA variant;
                              ' more than one such copy rejects this count of the second candidate
                              ' and the loop goes on with the next lower count.
                              Dim l_AnzahlBA As Integer = 0

                              If (m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, itemWR.Wechselrichter.Artikelnummer) = Auslegung.[Enum].AuslegungsVariante.KostalBA) Then
                                l_AnzahlBA = l_AnzahlBA + l_AnzahlWR
                              End If

                              If (m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, itemNeuerGenerator.Wechselrichter.Artikelnummer) = Auslegung.[Enum].AuslegungsVariante.KostalBA) Then
                                l_AnzahlBA = l_AnzahlBA + l_AnzahlNeuerGenerator
                              End If

                              If (m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, l_xprozentPassendeVerschaltung.Wechselrichter.Artikelnummer) = Auslegung.[Enum].AuslegungsVariante.KostalBA) Then
                                l_AnzahlBA = l_AnzahlBA + l_Generatoranzahlverhaeltnis
                              End If

                              If (l_AnzahlBA > 1) Then
                                Continue For
                              End If

                              Dim l_Kombi As Kombination.Data

                              l_Kombi = New Kombination.Data

                              ' Copies are stored, so later changes to the candidate objects do
                              ' not reach the stored combination.
                              l_Kombi.addVerschaltung(itemWR.copy, l_AnzahlWR)
                              l_Kombi.addVerschaltung(itemNeuerGenerator.copy, l_AnzahlNeuerGenerator)
                              l_Kombi.addVerschaltung(l_xprozentPassendeVerschaltung.copy, l_Generatoranzahlverhaeltnis)

                              ' The combination is added with its PV module total, the AC
                              ' phase-skew settings and the cancel object.
                              m_Ergebnis.addKombination(l_Kombi, l_Kombi.getAnzahlPVModule(False), m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, False, m_AuslegungCancel)

                              l_AnzahlKombinationen = l_AnzahlKombinationen + 1

                              ' Below the limit, the flag ends every loop up to the passes so the
                              ' next first candidate can be tried. At the limit, the whole search
                              ' ends.
                              If (l_AnzahlKombinationen < m_AnzahlKombinationenProFunktion) Then
                                l_KombinationGefunden = True
                                Exit For
                              Else
                                Exit Sub
                              End If

                            End If

                          End If

                        End If

                      Next

                      If (l_KombinationGefunden) Then
                        Exit For
                      End If

                    End If

                  End If

                Next

                If (l_KombinationGefunden) Then
                  Exit For
                End If

              Next

              If (l_KombinationGefunden) Then
                Exit For
              End If

            End If

          Next

          ' Reset so that the next first candidate starts its passes afresh.
          l_KombinationGefunden = False

        End If

      Next

    End Sub

    ''' <summary>
    ''' Before Berechne has run, or when no combination fits, this is the empty list created in the
    ''' constructor.
    ''' </summary>
    Public Function Ergebnis() As Auslegung.Kombination.DataList Implements IHochskallieren.Ergebnis
      Return Me.m_Ergebnis
    End Function

  End Class

End Namespace
