' Splits a scaling search over several roofs into a set of IHochskallieren jobs, runs them, and
' merges all their combinations into one DataList. Skallieren copies the Hashtable's values into a
' Verschaltung list. It then has GetAufgabenListe build the jobs, each of which receives that same
' list reference and the shared variant dictionary. In multi-thread mode the jobs run as parallel
' tasks after the list is built. Otherwise each job computes as soon as it is created. In both
' cases merging happens afterwards on the calling thread, and the merged result is read through
' Ergebnis.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.[Enum]



Namespace MehrereDaecher

    ''' <summary>
    ''' Holds the settings for one scaling run and passes each job only the subset of settings its
    ''' constructor takes.
    ''' </summary>
    Public Class HochskallierenThread

        Private ReadOnly m_ListeDachInfo As List(Of DachInfo)
        Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        ''' <summary>
        ''' Only the values of this table are used; they become m_Verschaltungsliste, and the keys
        ''' are ignored here.
        ''' </summary>
        Private ReadOnly m_Htab As Hashtable
        Private ReadOnly m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
        Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
        Private ReadOnly m_WieVieleLeistungsverhaeltinsseSchlechter As Integer
        Private ReadOnly m_MaxAnzahlErgebnisse As Integer
        Private ReadOnly m_BeachteMaxAnzahlBeiHochskallieren As Boolean
        Private ReadOnly m_VerschiebungsFaktor As Double
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        Private ReadOnly m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
        Private ReadOnly m_MaxAnazahlSchleifendurchlaeufe As Integer
        Private ReadOnly m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten As Boolean
        Private ReadOnly m_DachUebergreifendVerschalten As Boolean
        Private ReadOnly m_AuslegungCancel As AuslegungCancel
        ''' <summary>
        ''' Chooses between parallel tasks started in Skallieren and immediate sequential
        ''' computation inside GetAufgabenListe.
        ''' </summary>
        Private ReadOnly m_MultiThread As Boolean
        ''' <summary>
        ''' Created once in the constructor and never reset, so calling Skallieren twice adds the
        ''' second run's combinations to the first run's.
        ''' </summary>
        Private m_Ergebnis As DataList
        ''' <summary>
        ''' Rebuilt at the start of every Skallieren call and must be filled before GetAufgabenListe
        ''' runs, because the jobs receive this list object in their constructors.
        ''' </summary>
        Private m_Verschaltungsliste As List(Of Verschaltung)
        ''' <summary>
        ''' Copied onto every merged combination so the result records whether module variation was
        ''' done.
        ''' </summary>
        Private m_ModulVariationDurchgefuert As Boolean
        Private m_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante)

        ''' <summary>
        ''' Only stores the arguments; no computation happens until Skallieren is called.
        ''' </summary>
        Sub New(p_ListeDachInfo As List(Of DachInfo),
                p_PhasenSchieflastACseitigignorieren As Boolean,
                p_MaximaleSchwelleACSchieflast_kVA As Double,
                p_htab As Hashtable,
                p_MaxAnzahlWechselrichterDesZweitenTypes As Integer,
                p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                p_wieVieleLeistungsverhaeltinsseSchlechter As Integer,
                p_MaxAnzahlErgebnisse As Integer,
                p_BeachteMaxAnzahlBeiHochskallieren As Boolean,
                p_VerschiebungsFaktor As Double,
                p_AnzahlKombinationenProFunktion As Integer,
                p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                p_MaxAnazahlSchleifendurchlaeufe As Integer,
                p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten As Boolean,
                p_DachUebergreifendVerschalten As Boolean,
                p_AuslegungCancel As AuslegungCancel,
                p_MultiThread As Boolean,
                p_ModulVariationDurchgefuert As Boolean,
                p_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante)
            )

            m_ListeDachInfo = p_ListeDachInfo
            m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
            m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            m_Htab = p_htab
            m_MaxAnzahlWechselrichterDesZweitenTypes = p_MaxAnzahlWechselrichterDesZweitenTypes
            m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
            m_WieVieleLeistungsverhaeltinsseSchlechter = p_wieVieleLeistungsverhaeltinsseSchlechter
            m_MaxAnzahlErgebnisse = p_MaxAnzahlErgebnisse
            m_BeachteMaxAnzahlBeiHochskallieren = p_BeachteMaxAnzahlBeiHochskallieren
            m_VerschiebungsFaktor = p_VerschiebungsFaktor
            m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
            m_MaxAnazahlSchleifendurchlaeufe = p_MaxAnazahlSchleifendurchlaeufe
            m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten
            m_DachUebergreifendVerschalten = p_DachUebergreifendVerschalten
            m_AuslegungCancel = p_AuslegungCancel
            m_MultiThread = p_MultiThread

            m_ModulVariationDurchgefuert = p_ModulVariationDurchgefuert

            ' The result list exists from construction on, so Ergebnis never returns Nothing, even
            ' if Skallieren was never called or returned early.
            m_Ergebnis = New DataList
            m_AuslegungsVariantenDic = p_AuslegungsVariantenDic

        End Sub

        ''' <summary>
        ''' Fills the Verschaltung list, builds the jobs, runs them if in multi-thread mode, then
        ''' merges every non-empty job result into m_Ergebnis in job-list order.
        ''' </summary>
        Public Sub Skallieren()

            Dim alleAufgaben As List(Of IHochskallieren)

            ' Cleared before the null check, so a missing table still leaves an empty list, and
            ' the early return adds nothing to the result.
            m_Verschaltungsliste = New List(Of Verschaltung)

            If m_Htab Is Nothing Then
                Return
            End If

            ' Hashtable enumeration order is not defined, so the order of the Verschaltung list
            ' depends on hashing, not on insertion.
            Dim myEnumerator As IDictionaryEnumerator = m_Htab.GetEnumerator()
            While myEnumerator.MoveNext()
                m_Verschaltungsliste.Add(myEnumerator.Value)
            End While

            ' In single-thread mode this call already performs every computation; the code below
            ' only merges.
            alleAufgaben = GetAufgabenListe()

            ' Each job's Berechne runs on its own task. WaitAll blocks until all of them finish,
            ' and if any job throws, WaitAll rethrows wrapped in an AggregateException.
            If m_MultiThread Then
                Dim Tasks As New List(Of Task)
                For Each atask As IHochskallieren In alleAufgaben
                    Dim neueTask As New Task(AddressOf atask.Berechne)
                    neueTask.Start()
                    Tasks.Add(neueTask)
                Next
                Task.WaitAll(Tasks.ToArray)
            End If

            ' Merging runs only after all jobs are done and on this thread, so m_Ergebnis is never
            ' written concurrently; the merge order follows the job list, not completion order.
            For Each aThreadAufgabe As IHochskallieren In alleAufgaben

                ' Skips jobs that produced no result, a result without a combination list, or an
                ' empty one.
                If aThreadAufgabe.Ergebnis() IsNot Nothing AndAlso aThreadAufgabe.Ergebnis().getKombinationen IsNot Nothing AndAlso aThreadAufgabe.Ergebnis.getKombinationen.Count > 0 Then

                    For Each aErgebnisDaten As Kombination.Data In aThreadAufgabe.Ergebnis.getKombinationen()
                        aErgebnisDaten.ModulVariationDurchgefuert = m_ModulVariationDurchgefuert
                        ' Each combination is added together with its PV module count from
                        ' getAnzahlPVModule(False); the remaining fixed arguments are the same for
                        ' every combination.
                        m_Ergebnis.addKombination(aErgebnisDaten, aErgebnisDaten.getAnzahlPVModule(False), True, 0, True, Nothing)
                    Next

                End If

            Next

        End Sub

        ''' <summary>
        ''' Returns 1 or 3 jobs when roofs are connected separately and 6 or 8 when connections may
        ''' span roofs. The flag for more than three different connections adds two jobs in either
        ''' case. For example, spanning roofs with that flag off gives D4, D5, D6, D9, D10 and D11,
        ''' which is 6 jobs.
        ''' </summary>
        Private Function GetAufgabenListe() As List(Of IHochskallieren)
            Dim Aufgaben As List(Of IHochskallieren)

            Aufgaben = New List(Of IHochskallieren)

            ' Separate mode: each roof is connected on its own, with one connection, and
            ' optionally two or three.
            If Not (m_DachUebergreifendVerschalten) Then
                Dim D1 As IHochskallieren
                D1 = New VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_BeachteMaxAnzahlBeiHochskallieren, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                ' Computing before Add means that in single-thread mode jobs run in exactly the
                ' order they appear in the list.
                If Not (m_MultiThread) Then
                    D1.Berechne()
                End If
                Aufgaben.Add(D1)

                ' The two- and three-connection jobs also take the second-type inverter limit and
                ' the shift factor; the three-connection job additionally takes how many power
                ' ratios may be worse.
                If m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten Then
                    Dim D2 As IHochskallieren
                    D2 = New VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaxAnzahlWechselrichterDesZweitenTypes, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                    If Not (m_MultiThread) Then
                        D2.Berechne()
                    End If
                    Aufgaben.Add(D2)

                    Dim D3 As IHochskallieren
                    D3 = New VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaxAnzahlWechselrichterDesZweitenTypes, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_WieVieleLeistungsverhaeltinsseSchlechter, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                    If Not (m_MultiThread) Then
                        D3.Berechne()
                    End If
                    Aufgaben.Add(D3)
                End If

            Else
                ' Cross-roof mode: the unsymmetric two-type and three-type jobs receive the
                ' phase-imbalance flag and the per-connection percentage deviation.
                Dim D4 As IHochskallieren
                D4 = New VerschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypenThread(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D4.Berechne()
                End If
                Aufgaben.Add(D4)


                Dim D5 As IHochskallieren
                ' Unlike D4, this three-type job is also bounded by the maximum loop count.
                D5 = New VerschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypenThread(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_MaxAnazahlSchleifendurchlaeufe, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D5.Berechne()
                End If
                Aufgaben.Add(D5)

                Dim D6 As IHochskallieren
                ' Same job type and arguments as D1, so the separate-per-roof results are also
                ' part of the cross-roof result set.
                D6 = New VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_BeachteMaxAnzahlBeiHochskallieren, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D6.Berechne()
                End If
                Aufgaben.Add(D6)

                ' Same condition and same job types as D2 and D3 in separate mode.
                If m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten Then
                    Dim D7 As IHochskallieren
                    D7 = New VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaxAnzahlWechselrichterDesZweitenTypes, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                    If Not (m_MultiThread) Then
                        D7.Berechne()
                    End If
                    Aufgaben.Add(D7)


                    Dim D8 As IHochskallieren
                    D8 = New VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltungThread(m_ListeDachInfo, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaxAnzahlWechselrichterDesZweitenTypes, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_WieVieleLeistungsverhaeltinsseSchlechter, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                    If Not (m_MultiThread) Then
                        D8.Berechne()
                    End If
                    Aufgaben.Add(D8)
                End If

                ' Single inverter type across all sub-generators; like D1 and D6, it receives the
                ' flag for respecting the maximum count while scaling.
                Dim D9 As IHochskallieren
                D9 = New VerschalteAlleTeilgeneratorenAufEinenWRTypThread(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_BeachteMaxAnzahlBeiHochskallieren, m_AnzahlKombinationenProFunktion, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D9.Berechne()
                End If
                Aufgaben.Add(D9)

                Dim D10 As IHochskallieren
                ' The symmetric two-type and three-type jobs take the same arguments as their
                ' unsymmetric counterparts D4 and D5.
                D10 = New VerschalteAlleTeilgeneratorenSymetrischAufZweiWRTypenThread(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D10.Berechne()
                End If
                Aufgaben.Add(D10)

                Dim D11 As IHochskallieren
                D11 = New VerschalteAlleTeilgeneratorenSymetrischAufDreiWRTypenThread(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, m_Verschaltungsliste, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_MaxAnazahlSchleifendurchlaeufe, m_AuslegungCancel, m_AuslegungsVariantenDic)
                If Not (m_MultiThread) Then
                    D11.Berechne()
                End If
                Aufgaben.Add(D11)

            End If

            ' In single-thread mode every job in this list has already been computed; in
            ' multi-thread mode none has started yet.
            Return Aufgaben


        End Function

        ''' <summary>
        ''' Returns the accumulated merged combinations; the list is complete only after Skallieren
        ''' has returned.
        ''' </summary>
        Public Function Ergebnis() As DataList
            Return m_Ergebnis
        End Function

    End Class

End Namespace
