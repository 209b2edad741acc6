' Builds wiring combinations that split the modules of several roofs across three wirings, each
' repeated a whole number of times, and collects them in a DataList. Berechne runs one pass. Each
' first wiring from SkalierungsVerwaltung that fits the roofs is tried with repeat counts from its
' maximum down to a lower bound set by the allowed deviation. For each count, a second wiring must
' cover exactly the roofs that still have modules: first with the same inverter type, then the
' same maker, then any. AllgemeineMethoden then supplies a third wiring for the remainder. The
' pass stops on cancellation, on either loop cap, or once enough combinations were added, and
' Ergebnis hands out the list.
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace MehrereDaecher
    ''' <summary>
    ''' Holds the roof data and the limits for one run. Every candidate wiring is drawn from the
    ''' SkalierungsVerwaltung built from the constructor's wiring list, and results accumulate in a
    ''' single DataList.
    ''' </summary>
    Public Class VerschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypenThread
        Implements IHochskallieren

        ''' <summary>
        ''' Roofs in a fixed order. The per-roof module lists built during generation are indexed in
        ''' parallel with this list, so the position of an entry here is what links a count to its
        ''' DachID.
        ''' </summary>
        Private ReadOnly m_ListeDachInfo As List(Of DachInfo)
        ''' <summary>
        ''' Passed unchanged to DataList.addKombination together with the next field; this class
        ''' never evaluates either of them itself.
        ''' </summary>
        Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        ''' <summary>
        ''' Handed to the third-wiring search as the allowed gap between power ratios, measured
        ''' against the first wiring's ratio.
        ''' </summary>
        Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
        ''' <summary>
        ''' Used both to compute the first wiring's Leistungsverhaeltnis and as a separate argument
        ''' to the third-wiring search.
        ''' </summary>
        Private ReadOnly m_VerschiebungsFaktor As Double
        ''' <summary>
        ''' Generation stops once this many addKombination calls have been made.
        ''' </summary>
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        ''' <summary>
        ''' Treated as a fraction, not a percentage: 0.2 lets a repeat count drop to 80 % of its
        ''' maximum before smaller counts are no longer tried.
        ''' </summary>
        Private ReadOnly m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
        ''' <summary>
        ''' Caps two separate counters: examined second-wiring candidates and tried scalings of
        ''' them.
        ''' </summary>
        Private ReadOnly m_MaxAnazahlSchleifendurchlaeufe As Integer
        ''' <summary>
        ''' Polled at every loop level; a set Cancel flag ends generation with whatever was already
        ''' added.
        ''' </summary>
        Private ReadOnly m_AuslegungCancel As AuslegungCancel

        ''' <summary>
        ''' Groups the candidate wirings under string keys. Outer keys pick first and second
        ''' wirings; keys built from roof IDs pick the third.
        ''' </summary>
        Private m_SkV As SkalierungsVerwaltung
        ''' <summary>
        ''' Created once per instance, so a repeated Berechne adds to the same list.
        ''' </summary>
        Private m_Ergebnis As DataList
        Private m_AllgemeineMethoden As AllgemeineMethoden
        ''' <summary>
        ''' Maps inverter article numbers to an AuslegungsVariante, looked up through
        ''' getAuselgungsVariante.
        ''' </summary>
        Private m_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante)

        ''' <summary>
        ''' Only stores references and builds the helpers; nothing is computed until Berechne. The
        ''' lists and the dictionary are kept as given, not copied here.
        ''' </summary>
        Public Sub New(p_ListeDachInfo As List(Of DachInfo), p_PhasenSchieflastACseitigignorieren As Boolean, p_MaximaleSchwelleACSchieflast_kVA As Double, p_Verschaltungsliste As List(Of Verschaltung),
                       p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, p_VerschiebungsFaktor As Double, p_AnzahlKombinationenProFunktion As Integer, p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                       p_MaxAnazahlSchleifendurchlaeufe As Integer, p_AuslegungCancel As UebergabeParameter.AuslegungCancel, p_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante))

            Me.m_ListeDachInfo = p_ListeDachInfo
            Me.m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
            Me.m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            Me.m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
            Me.m_VerschiebungsFaktor = p_VerschiebungsFaktor
            Me.m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            Me.m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
            Me.m_MaxAnazahlSchleifendurchlaeufe = p_MaxAnazahlSchleifendurchlaeufe
            Me.m_AuslegungCancel = p_AuslegungCancel
            ' The wiring list is handed straight to SkalierungsVerwaltung, which supplies every
            ' candidate list read later through getKeys and getVerschaltungsliste.
            Me.m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
            Me.m_Ergebnis = New DataList
            Me.m_AllgemeineMethoden = New AllgemeineMethoden
            Me.m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
        End Sub


        ''' <summary>
        ''' Runs generation synchronously and measures its duration and result count; the
        ''' combinations themselves are reached only through Ergebnis.
        ''' </summary>
        Public Sub Berechne() Implements IHochskallieren.Berechne
            Dim l_WannAngefangen = DateTime.Now

            VerschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen()

            Dim l_Laufzeit = DateTime.Now - l_WannAngefangen

            Dim l_AnzahlKombinationen As Integer = 0
            ' Guards against a missing list of combinations so the count simply stays 0.
            If m_Ergebnis IsNot Nothing AndAlso m_Ergebnis.getKombinationen() IsNot Nothing Then
                l_AnzahlKombinationen = m_Ergebnis.getKombinationen().Count
            End If
        End Sub

        ''' <summary>
        ''' Each first wiring produces at most one three-part combination: after the first success
        ''' the nested loops unwind to the next first wiring.
        ''' </summary>
        Private Sub VerschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen()

            ' Info:
            ' Alle Teilkombinationen mit 3 WR wurden bereits in der Vorstufe (VerschaltePassendeTeilkombinationenAufEineKombinationMit3WR) erzeugt
            ' Hier fehlt nur noch der Rest.

            If m_SkV Is Nothing Then Exit Sub
            ' A cancellation before the start leaves the result list as it was.
            If m_AuslegungCancel.Cancel Then Exit Sub

            ' Counts addKombination calls, whether or not DataList keeps the entry, and is
            ' compared with m_AnzahlKombinationenProFunktion.
            Dim l_AnzahlKombinationenBisherOhneDuplikatcheck As Integer = 0
            ' -1 marks "no roof examined yet" so that the first roof sets the value and later
            ' roofs can only lower it.
            Dim l_AnzahlWiederholungenDerRestKombination As Integer = -1
            ' Set after a combination is built; each enclosing loop checks it to unwind up to the
            ' repeat-count loop.
            Dim l_ErzeugungAngebrochen As Boolean = False
            ' Incremented for each second-wiring candidate but only compared with the cap before
            ' each first wiring, so the cap can be exceeded within one first wiring.
            Dim l_SchleifenCounter As Integer = 0
            ' Incremented for each tried scaling and checked immediately, ending the whole method
            ' when it passes the cap.
            Dim l_HochskalierungsDurchlaeufe As Integer = 0
            ' Lower-bound factor for repeat counts, e.g. a deviation of 0.25 gives 0.75.
            Dim l_Leistungsverhaeltnis_ProzentVerschiebung As Double = (1 - Me.m_ProzentualeAbweichungEinzelnerVerschaltungen)

            'Alle DachTeilfeldNrUndLeistungsverhaeltnis_prozent durcharbeiten
            For Each l_RestFolgeWR As String In m_SkV.getKeys()
                ' get immer eine verschaltung mit genau dem "richtigen" WR
                Dim l_RestListeMit1WR As List(Of Verschaltung) = m_SkV.getVerschaltungsliste(l_RestFolgeWR)

                ' Keeps a wiring only if on every roof it either uses no modules or the roof holds
                ' at least as many as it needs. A roof of 10 modules and a wiring needing 12 there
                ' gives Floor(10/12) = 0, so the wiring is dropped. ToList evaluates each filter
                ' at once, while l_DachCounter still holds the current roof.
                For l_DachCounter As Integer = 0 To m_ListeDachInfo.Count() - 1
                    If l_RestListeMit1WR IsNot Nothing Then
                        l_RestListeMit1WR = l_RestListeMit1WR.Where(Function(bal) (Me.m_ListeDachInfo(l_DachCounter).AnzahlModule > 0 AndAlso
                                                                                  bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(l_DachCounter).DachID) > 0 AndAlso
                                                                                  CInt(Math.Floor(Me.m_ListeDachInfo(l_DachCounter).AnzahlModule / bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(l_DachCounter).DachID))) > 0) OrElse
                                                                                 bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(l_DachCounter).DachID) = 0).ToList()
                    End If

                Next

                ' A key whose wirings all fail the roof check contributes nothing.
                If l_RestListeMit1WR Is Nothing OrElse l_RestListeMit1WR.Count = 0 Then
                    Continue For
                End If

                For Each lv_RestKombi As Verschaltung In l_RestListeMit1WR

                    ' Exceeding the loop cap ends the whole method, not only the current key.
                    If l_SchleifenCounter > Me.m_MaxAnazahlSchleifendurchlaeufe Then Return
                    If Me.m_AuslegungCancel.Cancel Then Return

                    ' Zerlege die sich wiederholende Kombination des Dachteilfelds (lv_RestKombi). Es wird ermittelt,
                    ' wie oft die Kombi komplett verschaltet werden kann. Es kann häufiger als einmal sein - oder 0 mal.
                    l_AnzahlWiederholungenDerRestKombination = -1
                    Dim l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf As Boolean = True
                    ' The repeat count is the smallest Floor(roof modules / modules the wiring
                    ' uses there) over the roofs it uses. Roof A with 40 modules and 12 used gives
                    ' 3; roof B with 20 and 8 used gives 2; so at most 2 copies fit.
                    For l_DachCounter As Integer = 0 To m_ListeDachInfo.Count() - 1
                        Dim l_WievieleModuleSindVorhanden As Integer = lv_RestKombi.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(l_DachCounter).DachID)
                        ' Roofs this wiring does not touch put no limit on its repeat count.
                        If l_WievieleModuleSindVorhanden <= 0 Then
                            Continue For
                        End If

                        Dim l_HskliDesSchaetztenLeistungsverhältnisse As Integer = CInt(Math.Floor(CInt(Me.m_ListeDachInfo(l_DachCounter).AnzahlModule) / l_WievieleModuleSindVorhanden))

                        ' The wiring does not fit even once on this roof, so it is abandoned.
                        If l_HskliDesSchaetztenLeistungsverhältnisse = 0 Then
                            l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf = False
                            Exit For
                        End If

                        ' The first roof that is used sets the count; later roofs can only lower
                        ' it.
                        If l_AnzahlWiederholungenDerRestKombination < 0 Then
                            l_AnzahlWiederholungenDerRestKombination = l_HskliDesSchaetztenLeistungsverhältnisse
                        End If
                        If l_AnzahlWiederholungenDerRestKombination > l_HskliDesSchaetztenLeistungsverhältnisse Then
                            l_AnzahlWiederholungenDerRestKombination = l_HskliDesSchaetztenLeistungsverhältnisse
                        End If

                    Next


                    ' A wiring that uses no roof keeps -1 and is skipped here.
                    If l_AnzahlWiederholungenDerRestKombination > 0 Then
                        If l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf Then

                            ' Lower end of the repeat range. A count of 5 with factor 0.8 gives 4,
                            ' so 5 and 4 are tried. CInt rounds half to even, so 3 × 0.5 = 1.5
                            ' becomes 2. A result of 0 is raised to 1, so at least one copy is
                            ' always tried.
                            Dim l_AnzahlWiederholungenDerRestKombinationMultiplikator As Integer = CInt(l_AnzahlWiederholungenDerRestKombination * l_Leistungsverhaeltnis_ProzentVerschiebung)
                            If 0 = l_AnzahlWiederholungenDerRestKombinationMultiplikator Then
                                l_AnzahlWiederholungenDerRestKombinationMultiplikator = 1
                            End If

                            ' Larger repeat counts come first; a success ends this loop, so the
                            ' largest count that works is the one kept.
                            For i As Integer = l_AnzahlWiederholungenDerRestKombination To l_AnzahlWiederholungenDerRestKombinationMultiplikator Step -1
                                If m_AuslegungCancel.Cancel Then Return
                                Dim l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 As Boolean = True
                                Dim l_ModulArray2 As New List(Of Integer)
                                ' Modules left on each roof after i copies of the first wiring, in
                                ' m_ListeDachInfo order. Roof A: 40 − 12 × 2 = 16.
                                For DachCounter As Integer = 0 To m_ListeDachInfo.Count() - 1
                                    Dim l_WievieleModuleSindVorhanden2 As Integer = lv_RestKombi.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(DachCounter).DachID)
                                    Dim l_DachInfoMinusRest As Integer = m_ListeDachInfo(DachCounter).AnzahlModule - l_WievieleModuleSindVorhanden2 * i
                                    ' A negative remainder makes the split impossible. The list is
                                    ' emptied so no partial counts are used.
                                    If 0 > l_DachInfoMinusRest Then
                                        l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = False
                                        l_ModulArray2 = New List(Of Integer)
                                        Exit For
                                    End If
                                    l_ModulArray2.Add(m_ListeDachInfo(DachCounter).AnzahlModule - l_WievieleModuleSindVorhanden2 * i)
                                Next

                                If l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = True Then


                                    ' The second wiring is searched in every group, independent of
                                    ' the key the first wiring came from.
                                    For Each lv_RandomRestKombiVallFolgeWR As String In m_SkV.getKeys()

                                        ' Type and maker are read as strings because the filters
                                        ' below compare them with string equality.
                                        Dim lv_IndexWechselrichter As String = CStr(lv_RestKombi.Wechselrichter.Typ)
                                        Dim lv_HerstellerWechselrichter As String = CStr(lv_RestKombi.Wechselrichter.Hersteller)

                                        ' Three tiers from strict to loose: same inverter type,
                                        ' same maker, any inverter. Each tier starts again from
                                        ' the full group list, so candidates from an earlier tier
                                        ' appear again in later ones.
                                        For l_AnzahlDerWechselrichtertypenCounter As Integer = 1 To 3

                                            Dim l_TempListRest As List(Of Verschaltung) = m_SkV.getVerschaltungsliste(lv_RandomRestKombiVallFolgeWR)

                                            ' Filtering roof by roof keeps only wirings that use
                                            ' modules exactly on the roofs with a remainder and
                                            ' need no more than is left there. A roof with modules
                                            ' left but untouched by the wiring excludes it, and so
                                            ' does touching an emptied roof.
                                            For lv_passendeVerschaltungs_counter As Integer = 0 To l_ModulArray2.Count() - 1
                                                Select Case l_AnzahlDerWechselrichtertypenCounter
                                                    Case 1
                                                        ' Tier 1 adds an equal inverter type to the shared
                                                        ' module condition.
                                                        If l_TempListRest IsNot Nothing Then
                                                            ' passende Modulanzahl und gleicher Wechselrichtertyp
                                                            l_TempListRest = l_TempListRest _
                                                                    .Where(Function(bal) ((l_ModulArray2(lv_passendeVerschaltungs_counter) > 0 AndAlso
                                                                                           bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) > 0 AndAlso
                                                                                           CInt(Math.Floor(l_ModulArray2(lv_passendeVerschaltungs_counter) / bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID))) > 0) OrElse
                                                                                          (l_ModulArray2(lv_passendeVerschaltungs_counter) = 0 AndAlso
                                                                                           bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) = 0)) AndAlso
                                                                                         bal.Wechselrichter.Typ = lv_IndexWechselrichter).ToList()
                                                        End If
                                                    Case 2
                                                        ' Tier 2 relaxes the match to an equal inverter
                                                        ' maker.
                                                        If l_TempListRest IsNot Nothing Then
                                                            ' passende Modulanzahl und gleicher Wechselrichterhersteller
                                                            l_TempListRest = l_TempListRest _
                                                                    .Where(Function(bal) ((l_ModulArray2(lv_passendeVerschaltungs_counter) > 0 AndAlso
                                                                                           bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) > 0 AndAlso
                                                                                           CInt(Math.Floor(l_ModulArray2(lv_passendeVerschaltungs_counter) / bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID))) > 0) OrElse
                                                                                          (l_ModulArray2(lv_passendeVerschaltungs_counter) = 0 AndAlso
                                                                                           bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) = 0)) AndAlso
                                                                                         bal.Wechselrichter.Hersteller = lv_HerstellerWechselrichter).ToList()
                                                        End If
                                                    Case 3
                                                        ' Tier 3 applies only the module condition.
                                                        If l_TempListRest IsNot Nothing Then
                                                            ' passende Modulanzahl, beliebiger Wechselrichter
                                                            l_TempListRest = l_TempListRest _
                                                                    .Where(Function(bal) (l_ModulArray2(lv_passendeVerschaltungs_counter) > 0 AndAlso
                                                                                          bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) > 0 AndAlso
                                                                                          CInt(Math.Floor(l_ModulArray2(lv_passendeVerschaltungs_counter) / bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID))) > 0) OrElse
                                                                                         (l_ModulArray2(lv_passendeVerschaltungs_counter) = 0 AndAlso
                                                                                          bal.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(lv_passendeVerschaltungs_counter).DachID) = 0)).ToList()
                                                        End If

                                                End Select
                                                ' Once no candidate is left, further roofs cannot
                                                ' refill the list, so filtering stops.
                                                If l_TempListRest Is Nothing OrElse l_TempListRest.Count = 0 Then
                                                    Exit For
                                                End If
                                            Next

                                            If Not (l_TempListRest Is Nothing OrElse l_TempListRest.Count = 0) Then
                                                For Each lv_verschaltung As Verschaltung In l_TempListRest

                                                    ' Counts every candidate examined, including ones
                                                    ' rejected below.
                                                    l_SchleifenCounter += 1

                                                    If m_AuslegungCancel.Cancel Then Return

                                                    Dim l_ErzeugungMoeglich As Boolean = True
                                                    Dim l_Hochskalierung As Integer = -1

                                                    ' The scaling is the smallest Floor(remainder /
                                                    ' modules used) over the roofs. Remainders 16 and 9
                                                    ' with 4 and 3 used give 4 and 3, so the scaling is
                                                    ' 3.
                                                    For hochskaliungCounter As Integer = 0 To l_ModulArray2.Count() - 1
                                                        Dim l_ModuleDesBuendels As Integer = lv_verschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(hochskaliungCounter).DachID)
                                                        ' A roof that still has modules but is not reached
                                                        ' by this wiring rules it out.
                                                        If l_ModuleDesBuendels = 0 Then
                                                            If l_ModulArray2(hochskaliungCounter) > 0 Then
                                                                l_ErzeugungMoeglich = False
                                                                Exit For
                                                            End If
                                                        End If
                                                        If l_ModuleDesBuendels > 0 Then
                                                            Dim l_HochskalierungDesFeldes As Integer = CInt(Math.Floor(l_ModulArray2(hochskaliungCounter) / l_ModuleDesBuendels))
                                                            ' The wiring needs more modules than are left on
                                                            ' this roof.
                                                            If l_HochskalierungDesFeldes = 0 Then
                                                                l_ErzeugungMoeglich = False
                                                                Exit For
                                                            End If
                                                            If l_Hochskalierung < 0 Then
                                                                l_Hochskalierung = l_HochskalierungDesFeldes
                                                            End If
                                                            If l_Hochskalierung > l_HochskalierungDesFeldes Then
                                                                l_Hochskalierung = l_HochskalierungDesFeldes
                                                            End If
                                                        End If
                                                    Next

                                                    If Not l_ErzeugungMoeglich Then Continue For
                                                    ' Stays -1 when the wiring uses no roof, which is
                                                    ' rejected here.
                                                    If l_Hochskalierung <= 0 Then Continue For

                                                    Dim l_MaximaleHochskalierung As Integer
                                                    ' Same lower bound rule as for the first wiring: 3 ×
                                                    ' 0.8 = 2.4 becomes 2, so scalings 3 and 2 are
                                                    ' tried.
                                                    l_MaximaleHochskalierung = CInt(l_Hochskalierung * l_Leistungsverhaeltnis_ProzentVerschiebung)

                                                    If l_MaximaleHochskalierung = 0 Then
                                                        l_MaximaleHochskalierung = 1
                                                    End If

                                                    For hochskalierungsCounter As Integer = l_Hochskalierung To l_MaximaleHochskalierung Step -1

                                                        If m_AuslegungCancel.Cancel Then Return

                                                        l_HochskalierungsDurchlaeufe += 1
                                                        ' The scaling cap ends the whole method, not just
                                                        ' this candidate.
                                                        If l_HochskalierungsDurchlaeufe > m_MaxAnazahlSchleifendurchlaeufe Then Return

                                                        Dim l_anzahlModule2 As New List(Of Integer)
                                                        l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = True

                                                        ' Leftover per roof after the second wiring: with
                                                        ' scaling 3, 16 − 4 × 3 = 4 and 9 − 3 × 3 = 0.
                                                        For lv_Counter As Integer = 0 To l_ModulArray2.Count() - 1

                                                            Dim l_AnzahlVerschaltungenDesBundels As Integer = lv_verschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(lv_Counter).DachID)
                                                            Dim l_Anzahl As Integer = l_ModulArray2(lv_Counter) - (CInt(l_AnzahlVerschaltungenDesBundels * hochskalierungsCounter))

                                                            ' A negative leftover means this scaling overshoots
                                                            ' a roof, so the next smaller scaling is tried.
                                                            If l_Anzahl < 0 Then

                                                                l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = False
                                                                l_anzahlModule2 = New List(Of Integer)

                                                                Exit For
                                                            End If

                                                            l_anzahlModule2.Add(l_ModulArray2(lv_Counter) - (CInt(l_AnzahlVerschaltungenDesBundels * hochskalierungsCounter)))
                                                        Next

                                                        If l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = False Then
                                                            Continue For
                                                        End If

                                                        ' Builds the lookup key for the third wiring from
                                                        ' the DachIDs of roofs that still have modules, in
                                                        ' m_ListeDachInfo order, joined with ";". Leftovers
                                                        ' on roofs 3 and 5 give "3;5;" and, after trimming,
                                                        ' "3;5".
                                                        Dim l_pTpMTP_key As String = String.Empty
                                                        For lv_AnzahlModuleCounter As Integer = 0 To l_anzahlModule2.Count - 1
                                                            If l_anzahlModule2.Item(lv_AnzahlModuleCounter) > 0 Then
                                                                l_pTpMTP_key = l_pTpMTP_key & CStr(m_ListeDachInfo(lv_AnzahlModuleCounter).DachID) & ";"
                                                            End If
                                                        Next
                                                        ' No leftover means two wirings already use every
                                                        ' module. Such splits are passed over because only
                                                        ' three-part combinations are built here.
                                                        If l_pTpMTP_key = String.Empty Then
                                                            Continue For
                                                        End If
                                                        ' The key is never empty at this point, since the
                                                        ' empty case was skipped just before.
                                                        If l_pTpMTP_key <> "" Then
                                                            ' Drops the trailing ";" left by the loop above.
                                                            Dim lv_LoeschenMenge As Integer = l_pTpMTP_key.Length - 1
                                                            l_pTpMTP_key = l_pTpMTP_key.Substring(0, lv_LoeschenMenge)
                                                        Else
                                                            Continue For
                                                        End If

                                                        'suche rests, so dass beide DachTeilfelder passen
                                                        Dim passendeVerschaltung As Verschaltung = m_AllgemeineMethoden.findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(
                                                            m_SkV.getVerschaltungsliste(l_pTpMTP_key), m_ListeDachInfo, l_anzahlModule2, hochskalierungsCounter,
                                                            lv_RestKombi.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor),
                                                            m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent,
                                                            m_VerschiebungsFaktor, CStr(lv_RestKombi.Wechselrichter.Typ), CStr(lv_RestKombi.Wechselrichter.Hersteller))
                                                        ' Nothing means the group for the leftover roofs
                                                        ' offers no wiring that meets the helper's criteria.
                                                        ' These are based on the leftovers, the current
                                                        ' scaling, the first wiring's power ratio and its
                                                        ' inverter type and maker.
                                                        If passendeVerschaltung Is Nothing Then
                                                            Continue For
                                                        End If

                                                        ' The third wiring's repeat count must be the same
                                                        ' on every roof it uses. CInt on the division rounds
                                                        ' rather than truncates. Leftovers 4 and 6 with 2
                                                        ' and 3 used give 2 and 2, which is accepted;
                                                        ' leftovers 4 and 8 with 2 and 2 used give 2 and 4,
                                                        ' which is rejected.
                                                        Dim l_HochskalierungPasser As Integer = -1
                                                        For lv_PasserCounter As Integer = 0 To l_anzahlModule2.Count - 1
                                                            Dim l_ModuleDesPassers As Integer = passendeVerschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(lv_PasserCounter).DachID)
                                                            ' Roofs the third wiring does not use take no part
                                                            ' in the consistency check.
                                                            If l_ModuleDesPassers <> 0 Then
                                                                If l_HochskalierungPasser < 0 Then
                                                                    l_HochskalierungPasser = CInt(l_anzahlModule2(lv_PasserCounter) / l_ModuleDesPassers)
                                                                End If
                                                                If l_HochskalierungPasser <> CInt(l_anzahlModule2(lv_PasserCounter) / l_ModuleDesPassers) Then
                                                                    l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 = False
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next

                                                        If Not l_GehtUnSymetrischeAufteilungAufteDachTeilfelderAuf2 Then
                                                            Continue For
                                                        End If

                                                        ' Tallies copies of one particular
                                                        ' AuslegungsVariante. Each wiring whose inverter
                                                        ' article number maps to it adds its repeat count,
                                                        ' and a total above 1 rejects the combination. A
                                                        ' first wiring of that variant repeated twice
                                                        ' already gives 2.
                                                        Dim l_AnzahlKostalBA As Integer = 0
                                                        If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, CStr(lv_RestKombi.Wechselrichter.Artikelnummer)) = [Enum].AuslegungsVariante.KostalBA Then
                                                            l_AnzahlKostalBA += i
                                                        End If
                                                        If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, CStr(lv_verschaltung.Wechselrichter.Artikelnummer)) = [Enum].AuslegungsVariante.KostalBA Then
                                                            l_AnzahlKostalBA += hochskalierungsCounter
                                                        End If
                                                        If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, CStr(passendeVerschaltung.Wechselrichter.Artikelnummer)) = [Enum].AuslegungsVariante.KostalBA Then
                                                            l_AnzahlKostalBA += l_HochskalierungPasser
                                                        End If
                                                        If l_AnzahlKostalBA > 1 Then
                                                            Continue For
                                                        End If

                                                        ' The combination receives the results of copy(),
                                                        ' not the listed objects, which stay in
                                                        ' SkalierungsVerwaltung lists that are reused for
                                                        ' later candidates.
                                                        Dim lv_RestKombiKopie As Verschaltung = lv_RestKombi.copy()
                                                        Dim lv_VerschaltungKopie As Verschaltung = lv_verschaltung.copy()
                                                        Dim lv_PasserKopie As Verschaltung = passendeVerschaltung.copy()

                                                        ' Each wiring is added with its multiplicity: i for
                                                        ' the first, the current scaling for the second and
                                                        ' the computed count for the third.
                                                        Dim lv_PlatzhalterDataKombination As Kombination.Data = New Kombination.Data()

                                                        lv_PlatzhalterDataKombination.addVerschaltung(lv_RestKombiKopie, i)
                                                        lv_PlatzhalterDataKombination.addVerschaltung(lv_VerschaltungKopie, hochskalierungsCounter)
                                                        lv_PlatzhalterDataKombination.addVerschaltung(lv_PasserKopie, l_HochskalierungPasser)

                                                        ' Passes the combination's module count and the
                                                        ' phase-imbalance settings along; what is kept is up
                                                        ' to DataList.
                                                        Me.m_Ergebnis.addKombination(lv_PlatzhalterDataKombination, lv_PlatzhalterDataKombination.getAnzahlPVModule(False), m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, False, m_AuslegungCancel)

                                                        l_AnzahlKombinationenBisherOhneDuplikatcheck += 1
                                                        ' Reaching the requested number of combinations ends
                                                        ' the whole method.
                                                        If l_AnzahlKombinationenBisherOhneDuplikatcheck >= m_AnzahlKombinationenProFunktion Then Return

                                                        ' The flag makes every enclosing loop up to the
                                                        ' repeat-count loop exit in turn, so this first
                                                        ' wiring yields no further combination.
                                                        l_ErzeugungAngebrochen = True
                                                        Exit For

                                                    Next

                                                    ' Continues unwinding past the remaining
                                                    ' second-wiring candidates.
                                                    If l_ErzeugungAngebrochen = True Then
                                                        Exit For
                                                    End If
                                                Next

                                                ' Skips the remaining inverter tiers.
                                                If l_ErzeugungAngebrochen = True Then
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        ' Skips the remaining groups for the second wiring.
                                        If l_ErzeugungAngebrochen = True Then
                                            Exit For
                                        End If
                                    Next

                                    ' Also ends the repeat-count loop, so smaller values of i are
                                    ' not tried after a success.
                                    If l_ErzeugungAngebrochen = True Then
                                        Exit For
                                    End If
                                End If
                            Next

                            ' Reset before the next first wiring; otherwise that wiring's search
                            ' would stop after its first second-wiring candidate.
                            l_ErzeugungAngebrochen = False
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Returns the same DataList instance each time. It is empty until Berechne has run, and
        ''' every later run adds to it.
        ''' </summary>
        Public Function Ergebnis() As DataList Implements IHochskallieren.Ergebnis
            Return Me.m_Ergebnis
        End Function

    End Class
End Namespace
