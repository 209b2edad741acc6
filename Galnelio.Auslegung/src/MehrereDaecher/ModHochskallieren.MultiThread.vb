' Runs the multi-roof scaling as a set of parallel tasks. The entry sub copies its arguments into
' module fields, builds one shared SkalierungsVerwaltung and the combined connection list, and
' creates a fresh result DataList for each strategy. It then starts one, three, six or eight
' tasks, depending on two flags. Each task runs a parameterless wrapper that reads the module
' fields and hands them to the same-named overload, which fills that strategy's own reKombiList.
' Every task has OnCompleted attached as its continuation, and all fields must be set before the
' first Start because the tasks read them concurrently.
Imports System.Collections.Concurrent
Imports System.Math
Imports Galnelio
Namespace MehrereDaecher
Partial Public Module ModHochskallieren





    ''' <summary>
    ''' p_htab and p_AuslegungCancel arrive as Object; the CType casts below throw
    ''' InvalidCastException unless they are a Hashtable and an UebergabeParameter.AuslegungCancel.
    ''' The one-connection-per-roof strategy runs in every case. The cross-roof strategies run only
    ''' when p_DachUebergreifendVerschalten is True. The two- and three-connection per-roof variants
    ''' run only when p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten is True.
    ''' </summary>
    Private Sub StartHochskalieren_MultiThread(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo), ByVal p_PhasenSchieflastACseitigignorieren As Boolean, ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, ByVal p_htab As Object, ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
    ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer, ByVal p_MaxAnzahlErgebnisse As Integer, _
    ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, ByVal p_VerschiebungsFaktor As Double, ByVal p_AnzahlKombinationenProFunktion As Integer, ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, ByVal p_MaxAnazahlSchleifendurchlaeufe As Integer, ByVal p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten As Boolean, _
    ByVal p_DachUebergreifendVerschalten As Boolean, ByVal p_AuslegungCancel As Object)

        ' Raised before any task is created, so it is already True by the time the first
        ' continuation can run.
        m_NotReady = True

        Dim [enum] As IDictionaryEnumerator
        [enum] = CType(p_htab, Hashtable).GetEnumerator()

        Dim IDs As String = String.Empty

        ' Joins the roof IDs with "-" and puts no separator after the last one. For IDs 3, 7, 9
        ' the result is "3-7-9", a single roof gives just its ID, and an empty list leaves IDs as
        ' the empty string. IDs is used only as the key for skv.getVerschaltungsliste.
        For i As Integer = 0 To p_ListeDachInfo.Count - 1
            If p_ListeDachInfo.Count - 1 = i Then
                IDs = IDs & p_ListeDachInfo(i).DachID
            Else
                IDs = IDs & p_ListeDachInfo(i).DachID & "-"

            End If
        Next

        Dim lstVonVerschaltung As List(Of Verschaltung) = New List(Of Verschaltung)
        ' Every hashtable value is cast to Verschaltung, so any other value type throws here
        ' before a task starts; the keys are ignored.
        While [enum].MoveNext()

            lstVonVerschaltung.Add(CType([enum].Value, Verschaltung))
        End While

        ' Hashtable enumeration order is not defined, so this sort gives SkalierungsVerwaltung and
        ' the workers the same input order for the same hashtable.
        lstVonVerschaltung.Sort(AddressOf CompareVerschlatungNachWRLeistung)

        ' m_OpCount equals the number of tasks started below in each flag case. Cross-roof with
        ' the extra variants gives 8 (t1_1, t1_2, t0, t0b, t0d, t1, t2, t3). Cross-roof alone
        ' gives 6, the extra variants alone give 3 (t0, t0b, t0d), and neither flag gives 1 (t0).
        ' It is set before any Start so that it is in place before a continuation can fire; any
        ' change to the task list must keep this count in step.
        m_OpCount = 1 + 4 + 1
        If p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = True Then
            m_OpCount = 1 + 4 + 1 + 2
        End If
        If p_DachUebergreifendVerschalten = False And p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = False Then
            m_OpCount = 1
        End If
        If p_DachUebergreifendVerschalten = False Then
            If p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = True Then
                m_OpCount = 1 + 2
            End If
        End If

        ' These fields are the only channel to the parameterless task bodies, so they are all
        ' assigned before any task is created.
        m_ListeDachInfo = p_ListeDachInfo
        m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
        m_MaximaleSchwelleACSchieflast_kVA = p_MaximaleSchwelleACSchieflast_kVA
        m_htab = CType(p_htab, Hashtable)
        m_MaxAnzahlWechselrichterDesZweitenTypes = p_MaxAnzahlWechselrichterDesZweitenTypes
        m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
        m_wieVieleLeistungsverhaeltinsseSchlechter = p_wieVieleLeistungsverhaeltinsseSchlechter
        m_MaxAnzahlErgebnisse = p_MaxAnzahlErgebnisse
        m_BeachteMaxAnzahlBeiHochskallieren = p_BeachteMaxAnzahlBeiHochskallieren
        m_VerschiebungsFaktor = p_VerschiebungsFaktor
        m_AuslegungCancel = CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel)
        ' The parameter p_AnzahlKombinationenProFunktion is stored as
        ' m_MaxAnzahlErgebnisseProFunktion. This is the per-function limit that every wrapper
        ' passes on; m_MaxAnzahlErgebnisse is not handed to any wrapper in this file.
        m_MaxAnzahlErgebnisseProFunktion = p_AnzahlKombinationenProFunktion
        m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
        m_MaxAnazahlSchleifendurchlaeufe = p_MaxAnazahlSchleifendurchlaeufe

        ' Built once and shared by all tasks. The unsymmetric and per-roof wrappers receive skv
        ' itself, while the other three receive the combined list taken from it for the joined
        ' roof IDs.
        skv = New SkalierungsVerwaltung(lstVonVerschaltung)

        m_ListeVonVerschaltungenMitAllenDaechern = skv.getVerschaltungsliste(IDs)

        ' Fresh lists each run, so results from an earlier call do not mix in. Each numbered list
        ' is written by exactly one task: 1 one inverter type, 2 and 3 symmetric two and three
        ' types, 4 and 5 unsymmetric two and three types, 6, 7 and 8 per roof on one, two or three
        ' connections. reKombiList is reset too but is not given to any task here.
        reKombiList1 = New Kombination.DataList()
        reKombiList2 = New Kombination.DataList()
        reKombiList3 = New Kombination.DataList()
        reKombiList4 = New Kombination.DataList()
        reKombiList5 = New Kombination.DataList()
        reKombiList6 = New Kombination.DataList()
        reKombiList7 = New Kombination.DataList()
        reKombiList8 = New Kombination.DataList()
        reKombiList = New Kombination.DataList()

        ' Variable zum Zählen des Fortschritts...
        m_Counter = 0

        ' Without cross-roof connection only the per-roof strategies run, and the strategies that
        ' use the combined list m_ListeVonVerschaltungenMitAllenDaechern are skipped.
        If p_DachUebergreifendVerschalten = False Then

            ' erster Ansatz: SEHR symmetrisch
            Dim t0 As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung)

            ' The continuation is registered while the task is still unstarted, and only then is
            ' the task started.
            t0.ContinueWith(AddressOf OnCompleted)
            t0.Start()


            If p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = True Then
                'zweiter ansatz: so lala symmetrisch
                Dim t0b As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung)
                t0b.ContinueWith(AddressOf OnCompleted)
                t0b.Start()


                Dim t0d As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung)
                t0d.ContinueWith(AddressOf OnCompleted)
                t0d.Start()
            End If
        Else


            ' Cross-roof branch: the two unsymmetric strategies start first, then the per-roof
            ' ones, then the three that work on the combined list. All of them run in parallel, so
            ' this start order does not fix the order in which they finish.
            Dim t1_1 As Task = New Task(AddressOf verschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen)
            t1_1.ContinueWith(AddressOf OnCompleted)
            t1_1.Start()

            Dim t1_2 As Task = New Task(AddressOf verschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen)
            t1_2.ContinueWith(AddressOf OnCompleted)
            t1_2.Start()

            Dim t0 As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung)
            t0.ContinueWith(AddressOf OnCompleted)
            t0.Start()


            If p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = True Then
                'zweiter ansatz: so lala symmetrisch
                Dim t0b As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung)
                t0b.ContinueWith(AddressOf OnCompleted)
                t0b.Start()
                Dim t0d As Task = New Task(AddressOf VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung)
                t0d.ContinueWith(AddressOf OnCompleted)
                t0d.Start()
            End If

            Dim t1 As Task = New Task(AddressOf verschalteAlleTeilgeneratorenAufEinenWRTyp)
            t1.ContinueWith(AddressOf OnCompleted)
            t1.Start()


            Dim t2 As Task = New Task(AddressOf verschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen)
            t2.ContinueWith(AddressOf OnCompleted)
            t2.Start()


            Dim t3 As Task = New Task(AddressOf verschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen)
            t3.ContinueWith(AddressOf OnCompleted)
            t3.Start()
        End If

    End Sub

    ''' <summary>
    ''' Task body for the single-inverter-type strategy. It forwards the module fields and the
    ''' combined connection list to the overload, which fills reKombiList1. It also records start
    ''' and end times and reads the result count.
    ''' </summary>
    Private Sub verschalteAlleTeilgeneratorenAufEinenWRTyp()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        verschalteAlleTeilgeneratorenAufEinenWRTyp(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, m_ListeVonVerschaltungenMitAllenDaechern, reKombiList1, m_BeachteMaxAnzahlBeiHochskallieren, m_MaxAnzahlErgebnisseProFunktion, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        ' Count is read only when both the list and its getKombinationen collection are
        ' non-Nothing, so an empty or missing result leaves the count at 0.
        If reKombiList1 Is Nothing = False Then

            If reKombiList1.getKombinationen Is Nothing = False Then

                t11 = reKombiList1.getKombinationen.Count

            End If
        End If

    End Sub


    ''' <summary>
    ''' Task body for the symmetric two-inverter-type strategy; it writes to reKombiList2. Unlike
    ''' the single-type wrapper, it passes the shift factor and the power-ratio and per-connection
    ''' deviation limits instead of m_BeachteMaxAnzahlBeiHochskallieren.
    ''' </summary>
    Private Sub verschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        verschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, m_ListeVonVerschaltungenMitAllenDaechern, reKombiList2, m_VerschiebungsFaktor, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlErgebnisseProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim at As Integer = 0
        If reKombiList2 Is Nothing = False Then

            If reKombiList2.getKombinationen Is Nothing = False Then

                at = reKombiList2.getKombinationen.Count

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same as the symmetric two-type wrapper but for three types into reKombiList3, adding
    ''' m_MaxAnazahlSchleifendurchlaeufe as the loop limit.
    ''' </summary>
    Private Sub verschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        verschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, m_ListeVonVerschaltungenMitAllenDaechern, reKombiList3, m_VerschiebungsFaktor, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlErgebnisseProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_MaxAnazahlSchleifendurchlaeufe, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList3 Is Nothing = False Then

            If reKombiList3.getKombinationen Is Nothing = False Then

                t11 = reKombiList3.getKombinationen.Count

            End If

        End If


    End Sub


    ''' <summary>
    ''' Task body for the unsymmetric two-type strategy into reKombiList4. It receives skv rather
    ''' than the precomputed combined list, so the overload works from the shared
    ''' SkalierungsVerwaltung itself.
    ''' </summary>
    Private Sub verschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        verschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, skv, reKombiList4, m_VerschiebungsFaktor, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlErgebnisseProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList4 Is Nothing = False Then

            If reKombiList4.getKombinationen Is Nothing = False Then

                t11 = reKombiList4.getKombinationen.Count

            End If
        End If


    End Sub

    ''' <summary>
    ''' Three-type counterpart of the unsymmetric wrapper, writing reKombiList5 and also passing the
    ''' loop limit m_MaxAnazahlSchleifendurchlaeufe.
    ''' </summary>
    Private Sub verschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        verschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, skv, reKombiList5, m_VerschiebungsFaktor, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlErgebnisseProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_MaxAnazahlSchleifendurchlaeufe, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList5 Is Nothing = False Then

            If reKombiList5.getKombinationen Is Nothing = False Then

                t11 = reKombiList5.getKombinationen.Count

            End If
        End If

    End Sub

    ''' <summary>
    ''' Task body for the per-roof one-connection strategy, writing reKombiList6. It is the only
    ''' strategy started in every flag combination, so reKombiList6 is the list that is always
    ''' filled.
    ''' </summary>
    Private Sub VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, skv, reKombiList6, m_BeachteMaxAnzahlBeiHochskallieren, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlErgebnisseProFunktion, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList6 Is Nothing = False Then

            If reKombiList6.getKombinationen Is Nothing = False Then

                t11 = reKombiList6.getKombinationen.Count

            End If
        End If


    End Sub

    ''' <summary>
    ''' Per-roof two-connection strategy into reKombiList7. Alongside the shift factor and the
    ''' deviation limit, it also passes the cap on inverters of the second type.
    ''' </summary>
    Private Sub VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, skv, reKombiList7, m_BeachteMaxAnzahlBeiHochskallieren, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_MaxAnzahlWechselrichterDesZweitenTypes, m_VerschiebungsFaktor, m_MaxAnzahlErgebnisseProFunktion, m_ProzentualeAbweichungEinzelnerVerschaltungen, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList7 Is Nothing = False Then

            If reKombiList7.getKombinationen Is Nothing = False Then

                t11 = reKombiList7.getKombinationen.Count

            End If
        End If


    End Sub

    ''' <summary>
    ''' Per-roof three-connection strategy into reKombiList8. It is the only wrapper that passes
    ''' m_wieVieleLeistungsverhaeltinsseSchlechter, and it also takes the second-type inverter cap
    ''' and the shift factor.
    ''' </summary>
    Private Sub VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung()
        Dim start As DateTime
        Dim endx As DateTime

        start = Now

        VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung(m_ListeDachInfo, m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleACSchieflast_kVA, skv, reKombiList8, m_BeachteMaxAnzahlBeiHochskallieren, m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, m_wieVieleLeistungsverhaeltinsseSchlechter, m_MaxAnzahlWechselrichterDesZweitenTypes, m_VerschiebungsFaktor, m_MaxAnzahlErgebnisseProFunktion, m_AuslegungCancel)
        endx = Now

        Dim span As TimeSpan = endx - start

        Dim t11 As Integer = 0
        If reKombiList8 Is Nothing = False Then

            If reKombiList8.getKombinationen Is Nothing = False Then

                t11 = reKombiList8.getKombinationen.Count

            End If
        End If


    End Sub

End Module
End Namespace
