' Selection helpers for laying out a PV system: they classify inverter design variants and pick a
' DC optimizer, Y connector, module distributor, string coupling cable or DC disconnect from
' candidate lists. The Y connector, module distributor, coupling cable and disconnect lookups
' share one pattern: when no delegate is passed they run a built-in default choice over the list,
' otherwise they pack their arguments into a parameter object and hand it to the delegate, which
' must be of the matching delegate type declared here. getDCOptimierer applies, in sequence, the
' compatibility limits that CheckDCOptimierer tests for a single candidate, and then keeps one
' survivor.
#Region "Imports"

Imports System.Collections.Generic
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.UebergabeParameter
Imports Galnelio.Berechnung
Imports Galnelio.[Interface].Elektrik
Imports Galnelio.[Interface].Kontext
Imports Galnelio.Typ
Imports System.Linq

#End Region

Namespace [Module]

''' <summary>
''' The module has no fields, so none of its functions carry state from one call to the next.
''' </summary>
Public Module Suche

#Region "Öffentliche Methoden"

#Region "Typbezogene Behandlungen"

#Region "Filtere Kombination"

#Region "Delegate"

    ''' <summary>
    ''' Contract for a filter that receives a list of combinations plus a single-phase feed-in
    ''' threshold and an AC unbalanced-load threshold in kVA, and returns the resulting DataList.
    ''' </summary>
    Public Delegate Function FiltereKombination(ByVal p_ListeVonKombinationen As DataList, ByVal p_MaximaleSchwelleFuerEinPhasigeEinspeisung As Double, ByVal p_MaximaleSchwelleACSchieflast_kVA As Double) As DataList

#End Region

#End Region

#Region "Suche Wechselrichter"

    ''' <summary>Gibt zurück, ob ein Wechselrichter eine Standard KAC WR ist.</summary>
    ''' <param name="p_Auslegungsart">Auslegungsart.</param>
    ''' <returns>Ist eine Standart KAC Auslegung.</returns>
    ''' <remarks>Kann sein, dass im Laufe der Zeit weitere Auslegungsarten hierzu hinzukommen.</remarks>
    Friend Function IstKACOWRStandard(ByVal p_Auslegungsart As AuslegungsVariante) As Boolean
        ' True for exactly the eleven variants listed and False for every other value. Or does not
        ' short-circuit, but the comparisons have no side effects, so this changes nothing.
        If p_Auslegungsart = AuslegungsVariante.KACOMWSTATION _
        Or p_Auslegungsart = AuslegungsVariante.KACOTR3 _
        Or p_Auslegungsart = AuslegungsVariante.KACOXPHV _
        Or p_Auslegungsart = AuslegungsVariante.KACOXPHVTL _
        Or p_Auslegungsart = AuslegungsVariante.KACOSUP _
        Or p_Auslegungsart = AuslegungsVariante.KACOPBPXP _
        Or p_Auslegungsart = AuslegungsVariante.KACOPBPM _
        Or p_Auslegungsart = AuslegungsVariante.KACOPBPX _
        Or p_Auslegungsart = AuslegungsVariante.KACOPBPXI _
        Or p_Auslegungsart = AuslegungsVariante.KACOKWSTATION _
        Or p_Auslegungsart = AuslegungsVariante.KACOPOW Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Suche DCFreischalter"

#Region "Delegates"

    ''' <summary>
    ''' Delegat für die Methode DCFSuche () in der Klasse clsAuslegungsStrang.
    ''' </summary>
    ''' <param name="p_UebergabeParamerter_DCFSuche">Übergabeparamter</param>
    ''' <returns>Ein DC-Freischalter</returns>
    Public Delegate Function DCFSuche(ByVal p_UebergabeParamerter_DCFSuche As UebergabeParamerter_DCFSuche) _
    As IFreischalter

#End Region

    ''' <summary>Gibt zurück, ob ein Wechselrichter eine KAC WR TL3 ist.</summary>
    ''' <param name="p_Auslegungsart">Auslegungsart.</param>
    ''' <returns>Ist eine KAC Auslegung TL3.</returns>
    ''' <remarks>Kann sein, dass im Laufe der Zeit weitere Auslegungsarten hierzu hinzukommen.</remarks>
    Friend Function IstKACOWRTL3(ByVal p_Auslegungsart As AuslegungsVariante) As Boolean
        ' Only these three variants count as TL3; any other value returns False.
        If p_Auslegungsart = AuslegungsVariante.KacoTL3 _
        Or p_Auslegungsart = AuslegungsVariante.KACOTL3M _
        Or p_Auslegungsart = AuslegungsVariante.KACOTL3XL Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Suche DCOptimierer"

#Region "Delegates"

    ''' <summary>Delegat für die Methode DCOptimiere () in der Klasse clsAuslegungsStrang.</summary>
    ''' <param name="p_UebergabeParamerter_DCFSuche">Übergabeparamter</param>
    ''' <returns>Ein DC-Optimierer.</returns>
    Public Delegate Function DCOptimierer(ByVal p_UebergabeParamerter_DCFSuche As UebergabeParamerter_DCOptimierer) _
    As IDCOptimierer

#End Region

    ''' <summary>
    ''' The argument is typed Object but is cast to UebergabeParamerter_DCOptimierer on every
    ''' access, so an object of another type makes CType throw instead of returning Nothing.
    ''' </summary>
    Friend Function getDCOptimierer(ByVal p_UebergabeParamerter_DCFSuche As Object) As IDCOptimierer
        Dim l_DCOptimierer As IDCOptimierer = Nothing

        ' A null argument returns Nothing before any cast is attempted.
        If p_UebergabeParamerter_DCFSuche Is Nothing Then
            Return l_DCOptimierer
        End If

        ' If the optimizer list is Nothing, the Case True branch does nothing and the function
        ' returns Nothing.
        Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer).m_listeVonDCOptimierer Is Nothing
            Case False
                ' A module and an inverter are both required, because every filter below reads
                ' them; if either is missing the result is Nothing.
                Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer).m_PVModul Is Nothing
                    Case False
                    Case True
                        Return l_DCOptimierer
                End Select

                Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer).m_Wechselrichter Is Nothing
                    Case False
                    Case True
                        Return l_DCOptimierer
                End Select

                ' Each candidate must pass every filter in order, and any failure skips to the
                ' next candidate. The first candidate that passes is taken unconditionally, so the
                ' result depends on list order. For example, with A (500 W, 80 V) followed by B
                ' (400 W, 90 V), A is kept. With B first, B is kept and A is rejected, because 80
                ' V is not above 90 V.
                For Each l_DCOptimiererKandidat As IDCOptimierer In CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer).m_listeVonDCOptimierer
                    ' Integer.MinValue marks "no per-phase limit". For a phase count other than 1
                    ' or 3 neither Case runs, so no per-phase filter applies.
                    Dim l_MinAnzahl As Integer = Integer.MinValue
                    Dim l_MaxAnzahl As Integer = Integer.MinValue

                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_Wechselrichter.AnzahlEinspeisePhasen
                        ' A per-string maximum of 0 marks the optimizer as unusable at this phase
                        ' count, and the candidate is skipped.
                        Case 3
                            l_MinAnzahl = l_DCOptimiererKandidat.DCO_pro_Strang_Min_3Phasig
                            l_MaxAnzahl = l_DCOptimiererKandidat.DCO_pro_Strang_Max_3Phasig
                            If l_MaxAnzahl = 0 Then
                                Continue For
                            End If
                        Case 1
                            l_MinAnzahl = l_DCOptimiererKandidat.DCO_pro_Strang_Min_1Phasig
                            l_MaxAnzahl = l_DCOptimiererKandidat.DCO_pro_Strang_Max_1Phasig
                            If l_MaxAnzahl = 0 Then
                                Continue For
                            End If
                    End Select

                    ' The module's Pmpp_W may equal, but not exceed, the optimizer's DC input
                    ' power.
                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_PVModul.Pmpp_W <= l_DCOptimiererKandidat.Eingangleistung_DC_Watt
                        Case True
                        Case False
                            Continue For
                    End Select

                    ' The module's Uoc is evaluated at the minimum temperature, converted to
                    ' Decimal, with the same 1000 and True arguments that CheckDCOptimierer uses.
                    ' It is compared against the optimizer's maximum input voltage, with equality
                    ' passing.
                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_PVModul.getUoc_V(CType(CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_TempMin, Decimal), 1000, True) <= l_DCOptimiererKandidat.Eingangspannung_Max_Volt
                        Case True
                        Case False
                            Continue For
                    End Select

                    ' Isc at the maximum temperature must not exceed Eingangstrom_Max_Volt;
                    ' equality passes.
                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_PVModul.getIsc_A(CType(CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_TempMax, Decimal), 1000, True) <= l_DCOptimiererKandidat.Eingangstrom_Max_Volt
                        Case True
                        Case False
                            Continue For
                    End Select

                    ' Once a choice exists, a later candidate replaces it only if both its DC
                    ' input power and its maximum input voltage are strictly higher. For example,
                    ' current 400 W/60 V: 450 W/80 V replaces it, but 450 W/60 V does not. This
                    ' comparison runs before the Pac and module-count filters, so the replacement
                    ' still has to pass those.
                    If l_DCOptimierer Is Nothing = False Then
                        Select Case l_DCOptimierer.Eingangleistung_DC_Watt <
                                    l_DCOptimiererKandidat.Eingangleistung_DC_Watt
                            Case True
                            Case False
                                Continue For
                        End Select

                        Select Case l_DCOptimierer.Eingangspannung_Max_Volt <
                                    l_DCOptimiererKandidat.Eingangspannung_Max_Volt
                            Case True
                            Case False
                                Continue For
                        End Select
                    End If

                    ' The inverter's PacMax_VA must reach the optimizer's MinPacWechselrichter;
                    ' equality passes.
                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_Wechselrichter.PacMax_VA >= l_DCOptimiererKandidat.MinPacWechselrichter
                        Case True
                        Case False
                            Continue For
                    End Select

                    ' The candidate is kept only if the largest module count allowed at the
                    ' inverter reaches the optimizer's per-string minimum for the inverter's
                    ' phase count. For a phase count other than 1 or 3, l_MinAnzahl is still
                    ' Integer.MinValue, so this check always passes.
                    Select Case CType(p_UebergabeParamerter_DCFSuche, UebergabeParamerter_DCOptimierer
                    ).m_MaxAnzahlModule < l_MinAnzahl
                        Case True
                            Continue For
                        Case False
                    End Select

                    ' Reaching this point means every filter passed, so the candidate becomes the
                    ' new current choice.
                    l_DCOptimierer = l_DCOptimiererKandidat
                Next

            Case True
        End Select

        ' Returns the last candidate that survived, or Nothing if none did.
        Return l_DCOptimierer
    End Function

#End Region

#Region "Suche Y Stecker"

#Region "Delegates"

    ''' <summary>Delegat für die Methode YStackerSuche () in der Klasse clsAuslegungsStrang.</summary>
    ''' <param name="p_UebergabeParamerter_YSteckerSuche">Übergabeparamter</param>
    ''' <returns>Ein Ystecker.</returns>
    Public Delegate Function YSteckerSuche(ByVal p_UebergabeParamerter_YSteckerSuche As UebergabeParamerter_YSteckerSuche) _
    As IVerbindung

#End Region

    ''' <summary>
    ''' Without a delegate, the first connector in list order is returned whose DCAnschluss matches
    ''' p_AnschlussTyp and whose BuchseStecker matches p_Steckertyp. Inverter, module, Stufe and
    ''' Chance are used only on the delegate path, and p_AnschlussTyp is used only on the default
    ''' path.
    ''' </summary>
    Friend Function getYStecker(ByVal p_AnschlussTyp As Object, ByVal p_Steckertyp As Object, ByVal p_ListeVonVerbindern As List(Of IVerbindung), ByVal p_Wechselrichter As Object, ByVal p_PVModul As Object, ByVal p_Stufe As Integer, ByVal p_Chance As Integer, ByVal p_funk As Object) As IVerbindung
        If p_funk Is Nothing Then

            ' A null or empty list gives Nothing on the default path.
            If p_ListeVonVerbindern Is Nothing OrElse p_ListeVonVerbindern.Count = 0 Then
                Return Nothing
            End If

            ' The existing variable is used as the loop control variable, so after the loop it
            ' still holds the last element; that is why the explicit Return Nothing follows.
            Dim l_YVerbinder As IVerbindung = Nothing
            For Each l_YVerbinder In p_ListeVonVerbindern
                ' Both arguments are cast with CType, so values that cannot convert to Base or
                ' Stecker throw here rather than simply failing to match.
                If CType(l_YVerbinder.DCAnschluss, Base) = CType(p_AnschlussTyp, Base) AndAlso l_YVerbinder.BuchseStecker = CType(p_Steckertyp, Stecker) Then
                    Return l_YVerbinder
                End If
            Next

            Return Nothing
        End If

        ' On the delegate path the list is passed through unchecked, so a null or empty list is
        ' left for the delegate to handle.
        Dim l_UebergabeParamerter_YSteckerSuche As New UebergabeParamerter_YSteckerSuche(p_ListeVonVerbindern, CType(p_Steckertyp, Stecker), CType(p_Wechselrichter, IWechselrichter), CType(p_PVModul, IPVModul), p_Stufe, p_Chance)
        ' p_funk must be a YSteckerSuche delegate; any other type makes CType throw.
        Return CType(p_funk, YSteckerSuche)(l_UebergabeParamerter_YSteckerSuche)
    End Function

#End Region

#End Region

#Region "Suche Modulverteiler"

#Region "Delegates"

    ''' <summary>Delegat für die Methode ModulverteilerSuche () in der Klasse clsAuslegungsStrang.</summary>
    ''' <param name="p_UebergabeParamerter_ModulverteilerSuche">Übergabeparamter</param>
    ''' <returns>Ein Modulverteiler.</returns>
    Public Delegate Function ModulverteilerSuche(ByVal p_UebergabeParamerter_ModulverteilerSuche As UebergabeParamerter_ModulverteilerSuche) _
    As IModulverteiler

#End Region

    ''' <summary>
    ''' The default choice depends on p_StufeEinsVonZweiStufen. In stage one of two it picks the
    ''' distributor with the most inputs. Otherwise it picks the distributor with the fewest inputs
    ''' that still covers the wired inputs. The total string count and modules per string are used
    ''' only by the delegate.
    ''' </summary>
    Friend Function getModulverteiler(ByVal p_AnzahlBeschaltenerEingaengeMV As Integer,
                 ByVal p_ListeVonModulverteilern As List(Of IModulverteiler),
                 ByVal p_Wechselrichter As Object,
                 ByVal p_PVModul As Object,
                 ByVal p_AnzahlStraengeGesamt As Integer,
                 ByVal p_AnzahlModuleProStrang As Integer,
                 ByVal p_Stufe As Integer,
                 ByVal p_StufeEinsVonZweiStufen As Boolean,
                 ByVal p_Chance As Integer,
                 ByVal p_funk As Object) As IModulverteiler

        Dim l_UebergabeParamerter_ModulverteilerSuche As UebergabeParamerter_ModulverteilerSuche


        If p_funk Is Nothing Then
            ' A null or empty list returns Nothing on the default path.
            If p_ListeVonModulverteilern Is Nothing OrElse p_ListeVonModulverteilern.Count = 0 Then

                Return Nothing
            End If

            Dim l_MV As IModulverteiler = Nothing
            If p_StufeEinsVonZweiStufen = True Then
                'Soweit so gut wir bauen den größten Modulverteiler

                For Each l_ModulverteilerKandidat As IModulverteiler In p_ListeVonModulverteilern
                    ' The required input count is ignored in this branch, so the result can have
                    ' fewer inputs than needed. Ties go to the later entry because of <=: for
                    ' inputs 4, 8, 8 the second 8 is chosen.
                    If l_MV Is Nothing Then
                        l_MV = l_ModulverteilerKandidat
                    Else
                        If l_MV.AnzahlEingaenge <= l_ModulverteilerKandidat.AnzahlEingaenge Then
                            l_MV = l_ModulverteilerKandidat
                        End If
                    End If
                Next

            Else
                'Wir sollten uns eine Liste der kleinsten MV besorgen und einen aussuchen
                For Each l_ModulverteilerKandidat As IModulverteiler In p_ListeVonModulverteilern

                    ' Candidates with fewer inputs than p_AnzahlBeschaltenerEingaengeMV are never
                    ' taken. Ties keep the earlier entry because of the strict >. For example,
                    ' needing 5 with inputs 4, 8, 6, 6: 4 is skipped, 8 is taken, the first 6
                    ' replaces it, and the second 6 does not.
                    If l_MV Is Nothing Then

                        If p_AnzahlBeschaltenerEingaengeMV <= l_ModulverteilerKandidat.AnzahlEingaenge Then
                            l_MV = l_ModulverteilerKandidat
                        End If

                    ElseIf p_AnzahlBeschaltenerEingaengeMV <= l_ModulverteilerKandidat.AnzahlEingaenge Then
                        If l_MV.AnzahlEingaenge > l_ModulverteilerKandidat.AnzahlEingaenge Then
                            l_MV = l_ModulverteilerKandidat
                        End If

                    End If
                Next
            End If

            ' Nothing is returned if no distributor has enough inputs.
            Return l_MV
        Else
            ' Every argument, including the stage flag and Chance, goes into the parameter object,
            ' so the delegate can apply its own rule.
            l_UebergabeParamerter_ModulverteilerSuche = New _
                UebergabeParamerter_ModulverteilerSuche(p_ListeVonModulverteilern, CType(p_Wechselrichter, IWechselrichter), CType(p_PVModul, IPVModul), p_AnzahlBeschaltenerEingaengeMV, p_AnzahlStraengeGesamt, p_AnzahlModuleProStrang, p_Stufe, p_StufeEinsVonZweiStufen, p_Chance)
            Return CType(p_funk, ModulverteilerSuche)(l_UebergabeParamerter_ModulverteilerSuche)
        End If
    End Function

#End Region

#Region "Suche Strangkoppelleitung"

#Region "Delegates"

    ''' <summary>Delegat für die Methode StrangkoppelleitungenSuche () in der Klasse clsAuslegungsMPPT.</summary>
    ''' <param name="p_UebergabeParamerter_StrangkoppelleitungenSuche">Übergabeparamter</param>
    ''' <returns>Eine Strangkoppelleitung</returns>
    Public Delegate Function StrangkoppelleitungenSuche _
    (ByVal p_UebergabeParamerter_StrangkoppelleitungenSuche As UebergabeParamerter_StrangkoppelleitungenSuche) _
    As IStrangkoppelleitung

#End Region

    ''' <summary>
    ''' Without a delegate no selection is made: the first list entry is returned. Inverter, module
    ''' and Stufe matter only to the delegate.
    ''' </summary>
    Friend Function getStrangkoppelleitung(ByVal p_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung), ByVal p_Wechselrichter As Object, ByVal p_PVModul As Object, ByVal p_Stufe As Integer, ByVal p_funk As Object) As IStrangkoppelleitung
        Dim l_UebergabeParamerter_StrangkoppelleitungenSuche As UebergabeParamerter_StrangkoppelleitungenSuche

        If p_funk Is Nothing Then
            If p_ListeVonStrangkoppelleitung Is Nothing OrElse p_ListeVonStrangkoppelleitung.Count = 0 Then

                Return Nothing
            End If

            ' List order alone decides the result here.
            Return p_ListeVonStrangkoppelleitung.Item(0)
        Else
            l_UebergabeParamerter_StrangkoppelleitungenSuche = New UebergabeParamerter_StrangkoppelleitungenSuche(p_ListeVonStrangkoppelleitung, CType(p_Wechselrichter, IWechselrichter), CType(p_PVModul, IPVModul), p_Stufe)
            Return CType(p_funk, StrangkoppelleitungenSuche)(l_UebergabeParamerter_StrangkoppelleitungenSuche)
        End If

    End Function

#End Region

#Region "Suche Freischalter"

    ''' <summary>
    ''' The default path uses the same smallest-sufficient rule as the module distributor: fewest
    ''' inputs not below p_AnzahlBeschaltenerEingaenge, with the earlier entry kept on ties. The
    ''' per-input, total string and per-string module counts reach only the delegate.
    ''' </summary>
    Friend Function getFreischalter(ByVal p_listeVonFreischaltern As List(Of IFreischalter), ByVal p_Wechselrichter As Object, ByVal p_PVModul As Object, ByVal p_AnzahlBeschaltenerEingaenge As Integer, ByVal p_AnzahlMaxStraengeEingang As Integer, ByVal p_AnzahlStraengeGesamt As Integer, ByVal p_AnzahlModuleProStrang As Integer, ByVal p_funk As Object) As IFreischalter

        Dim l_UebergabeParamerter_DCFSuche As UebergabeParamerter_DCFSuche

        If p_funk Is Nothing Then
            ' A null or empty list returns Nothing.
            If p_listeVonFreischaltern Is Nothing OrElse p_listeVonFreischaltern.Count = 0 Then

                Return Nothing
            End If

            Dim l_DCF As IFreischalter = Nothing
            For Each l_DCFKandidat As IFreischalter In p_listeVonFreischaltern
                If l_DCF Is Nothing Then

                    ' The first disconnect with enough inputs starts the search. Smaller ones are
                    ' skipped, so if none is large enough the result stays Nothing.
                    If p_AnzahlBeschaltenerEingaenge <= l_DCFKandidat.AnzahlEingaenge Then
                        l_DCF = l_DCFKandidat
                    End If

                ElseIf p_AnzahlBeschaltenerEingaenge <= l_DCFKandidat.AnzahlEingaenge Then

                    ' A later fitting disconnect replaces the current one only if it has strictly
                    ' fewer inputs. For example, needing 3 with inputs 6, 4, 4, the first 4 is
                    ' kept.
                    If l_DCF.AnzahlEingaenge > l_DCFKandidat.AnzahlEingaenge Then
                        l_DCF = l_DCFKandidat
                    End If

                End If
            Next

            Return l_DCF
        Else
            l_UebergabeParamerter_DCFSuche = New _
                UebergabeParamerter_DCFSuche(p_listeVonFreischaltern, CType(p_Wechselrichter, IWechselrichter), CType(p_PVModul, IPVModul), p_AnzahlBeschaltenerEingaenge, p_AnzahlMaxStraengeEingang, p_AnzahlStraengeGesamt, p_AnzahlModuleProStrang)
            ' p_funk must be a DCFSuche delegate; any other type makes the cast throw.
            Return CType(p_funk, DCFSuche)(l_UebergabeParamerter_DCFSuche)
        End If
    End Function

#End Region

#End Region

#Region "Private Methoden"

#Region "Check DCOptimierer"

    ''' <summary>
    ''' Überprüft ob ein DCOptimierer mit einem Wechselrichter und einem PVModul kompatibel ist.
    ''' </summary>
    ''' <param name="p_DCI">Der DCOptimierer.</param>
    ''' <param name="p_PVModul">Das PVModul.</param>
    ''' <param name="p_Wechselrichter">Der Wechselrichter.</param>
    ''' <param name="p_TempMin">Minimale Modultemperatur.</param>
    ''' <param name="p_TempMax">Maximale Modultemeratur.</param>
    ''' <returns>True, wenn kompatibel ist, ansonsten False.</returns>
    Friend Function CheckDCOptimierer(ByVal p_DCI As Object, ByVal p_PVModul As Object, ByVal p_Wechselrichter As Object, ByVal p_TempMin As Decimal, ByVal p_TempMax As Decimal) As Boolean

        ' Each test returns False at the first failure. A phase count other than 1 or 3 skips both
        ' per-phase checks, as in getDCOptimierer.
        Select Case CType(p_Wechselrichter, IWechselrichter).AnzahlEinspeisePhasen = 3
            Case True
                If CType(p_DCI, IDCOptimierer).DCO_pro_Strang_Max_3Phasig = 0 Then
                    Return False
                End If
            Case False
        End Select

        Select Case CType(p_Wechselrichter, IWechselrichter).AnzahlEinspeisePhasen = 1
            Case True
                If CType(p_DCI, IDCOptimierer).DCO_pro_Strang_Max_1Phasig = 0 Then
                    Return False
                End If
            Case False
        End Select

        ' Equality passes each limit, matching the <= tests in getDCOptimierer. OrElse stops
        ' early, so getUoc_V and getIsc_A run only while the earlier limits hold.
        If CType(p_PVModul, IPVModul).Pmpp_W > CType(p_DCI, IDCOptimierer).Eingangleistung_DC_Watt _
        OrElse CType(p_PVModul, IPVModul).getUoc_V(p_TempMin, 1000, True) > CType(p_DCI, IDCOptimierer).Eingangspannung_Max_Volt _
        OrElse CType(p_PVModul, IPVModul).getIsc_A(p_TempMax, 1000, True) > CType(p_DCI, IDCOptimierer).Eingangstrom_Max_Volt Then
            Return False
        End If

        ' The inverter's PacMax_VA may equal MinPacWechselrichter but not fall below it. Unlike
        ' getDCOptimierer, this check ignores the maximum module count and compares against no
        ' other optimizer.
        Select Case CType(p_Wechselrichter, IWechselrichter).PacMax_VA < CType(p_DCI, IDCOptimierer).MinPacWechselrichter
            Case True
                Return False
            Case False
        End Select

        Return True
    End Function

#End Region

#End Region

End Module

End Namespace
