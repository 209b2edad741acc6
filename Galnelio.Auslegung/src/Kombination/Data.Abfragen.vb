' Query helpers of the Kombination data class that aggregate values over the wiring list
' m_listVerschaltungen: power ratio extremes, string and input counts, inverter lists and type
' counts, module distributor and module counts, and phase imbalance. Several getters store their
' result in a field (m_Phasenschieflast_W, m_AnzahlModulverteiler, m_AnzahlWechselrichterTypen,
' m_AnzahlModule) and return it unless asked to recompute. A stored value of zero counts as
' absent, so a zero result is computed again on every call. Module totals weight each wiring by
' m_listVerschaltungenWieOft, read at the same index as m_listVerschaltungen, and
' getModulAnzahlVerteilung relies on getAnzahlPVModule for the single-roof case.
Imports System.Xml.Serialization
Imports Galnelio.Auslegung.Strangverschaltung
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung.Rechnung.GeraeteInterface
Imports Galnelio.Helper.FaultAnalyse

Namespace Kombination

    Partial Public Class Data
        Implements IXmlSerializable, Galnelio.Interface.Strangverschaltung.Kombination.IData


#Region "Felder"
#End Region

#Region "SetterGetter"
        ''' <summary>
        ''' Returns the smallest percentage over all wirings, or Double.MaxValue for a missing or
        ''' empty list. The ratio is computed once more whenever a smaller value is found, so with
        ''' p_neuberechnen True such a wiring is calculated twice.
        ''' </summary>
        Public Function getMinimalesLeistungsverhaeltnis(ByVal p_IstStrangWechsleichterBeachten As Boolean, Optional p_neuberechnen As Boolean = False, Optional p_VerschiebungsFaktor As Double = 1) As Double
            If m_listVerschaltungen Is Nothing Then Return Double.MaxValue

            Dim _return As Double = Double.MaxValue
            For Each v As Verschaltung In m_listVerschaltungen
                If _return > v.getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten, p_neuberechnen, p_VerschiebungsFaktor) Then
                    _return = v.getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten, p_neuberechnen, p_VerschiebungsFaktor)
                End If
            Next
            Return _return
        End Function
        Public Function getMaximalesLeistungsverhaeltnis(ByVal p_IstStrangWechsleichterBeachten As Boolean, Optional p_neuberechnen As Boolean = False, Optional p_VerschiebungsFaktor As Double = 1) As Double
            ' A missing list returns Double.MaxValue, while an empty list skips the loop and
            ' returns the Double.MinValue start value.
            If m_listVerschaltungen Is Nothing Then Return Double.MaxValue

            Dim _return As Double = Double.MinValue
            For Each v As Verschaltung In m_listVerschaltungen
                If _return < v.getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten, p_neuberechnen, p_VerschiebungsFaktor) Then
                    _return = v.getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten, p_neuberechnen, p_VerschiebungsFaktor)
                End If
            Next
            Return _return
        End Function

        ''' <summary>
        ''' Builds a per-roof module count string in the order of p_Dachinfo, for example roofs with
        ''' 10 and 12 modules give "10/12". A single roof instead returns the weighted total from
        ''' getAnzahlPVModule.
        ''' </summary>
        Public Function getModulAnzahlVerteilung(ByVal p_Dachinfo As List(Of MehrereDaecher.UebergabeParameter.DachInfo), Optional ByVal Trennzeichen As String = "/") As String

            'keine Verschaltung
            If p_Dachinfo Is Nothing OrElse p_Dachinfo.Count = 0 Then Return "0"

            'nur eine Verschaltung
            If p_Dachinfo.Count = 1 Then Return getAnzahlPVModule().ToString

            Dim _return As String = String.Empty

            ' The separator follows every entry except the last, so no trailing separator is
            ' produced.
            For i As Integer = 0 To p_Dachinfo.Count - 1

                'Kette beginnen
                If i < p_Dachinfo.Count - 1 Then

                    'Nächste Verschaltung mit anhängen 
                    _return &= getAnzahlPVModuleAnInternerVerschaltung(p_Dachinfo(i).DachID) & Trennzeichen

                    'lettzter Verschaltung der Kette
                Else
                    _return &= getAnzahlPVModuleAnInternerVerschaltung(p_Dachinfo(i).DachID)
                End If

            Next

            Return _return
        End Function


        ''' <summary>
        ''' One entry per wiring that has an inverter, so identical inverters repeat and the
        ''' repetition factor is ignored. An empty result is turned into Nothing, so callers must
        ''' check for Nothing rather than for an empty list.
        ''' </summary>
        Public Function getWechselrichterAlle() As List(Of IWechselrichter)
            If m_listVerschaltungen Is Nothing Then Return Nothing

            Dim _return As New List(Of IWechselrichter)

            For Each v As Verschaltung In m_listVerschaltungen
                If v.Wechselrichter Is Nothing Then Continue For
                _return.Add(v.Wechselrichter)
            Next
            If _return Is Nothing OrElse _return.Count <= 0 Then Return Nothing
            Return _return
        End Function
        ''' <summary>
        ''' Sums the strings on the terminals of each wiring once, without multiplying by
        ''' m_listVerschaltungenWieOft.
        ''' </summary>
        Public Function getAnzahlStraenge() As Integer
            If m_listVerschaltungen Is Nothing Then
                Return 0
            End If

            getAnzahlStraenge = 0
            For Each v As Verschaltung In m_listVerschaltungen
                getAnzahlStraenge += v.ArrAnschlussklemmen.getAnzahlStraenge()
            Next
        End Function
        ''' <summary>
        ''' Same summation as getAnzahlStraenge, counting occupied terminal inputs instead of
        ''' strings.
        ''' </summary>
        Public Function getAnzahlBeschalteterEingaenge() As Integer
            If m_listVerschaltungen Is Nothing Then
                Return 0
            End If

            getAnzahlBeschalteterEingaenge = 0
            For Each v As Verschaltung In m_listVerschaltungen
                getAnzahlBeschalteterEingaenge += v.ArrAnschlussklemmen.getAnzahlbeschalteterAnschlussklemmen()
            Next
        End Function
        Public Function getPVModul() As IPVModul
            If m_listVerschaltungen Is Nothing Then Return Nothing
            ' Reads index 0, so the list must hold at least one wiring; the module of the first
            ' wiring stands for the whole combination.
            Return m_listVerschaltungen(0).PVModul
        End Function
        ''' <summary>
        ''' Unlike the other cached getters this one recomputes by default. A cached value is only
        ''' reused when it is above zero and p_Neuberechnen is False.
        ''' </summary>
        Public Function getPhasenschieflast_W(Optional ByVal p_Neuberechnen As Boolean = True) As Double

            If m_Phasenschieflast_W > 0 AndAlso p_Neuberechnen = False Then
                Return m_Phasenschieflast_W
            End If

            Dim A As Double = 0
            Dim B As Double = 0
            Dim C As Double = 0

            If Not m_listVerschaltungen Is Nothing Then
                For Each v As Verschaltung In m_listVerschaltungen
                    ' Three-phase inverters load all phases equally and would not change the
                    ' max-min difference, so they are skipped, as are wirings without a
                    ' Wechselrichter, which load no phase.
                    If v.Wechselrichter Is Nothing OrElse v.Wechselrichter.AnzahlEinspeisePhasen = 3 Then Continue For

                    ' Each feed-in phase of the inverter adds an equal share of PacNenn_VA to
                    ' whichever of A, B, C is currently lowest, with ties going to A, then B, then
                    ' C. Example: inverters of 4600 VA and 3000 VA, both single-phase, load A with
                    ' 4600 and B with 3000, leaving C at 0, so the result is 4600.
                    For i As Integer = 1 To v.Wechselrichter.AnzahlEinspeisePhasen
                        If A <= B AndAlso A <= C Then
                            A += v.Wechselrichter.PacNenn_VA / v.Wechselrichter.AnzahlEinspeisePhasen
                        ElseIf B <= A AndAlso B <= C Then
                            B += v.Wechselrichter.PacNenn_VA / v.Wechselrichter.AnzahlEinspeisePhasen
                        ElseIf C <= A AndAlso C <= B Then
                            C += v.Wechselrichter.PacNenn_VA / v.Wechselrichter.AnzahlEinspeisePhasen
                        End If
                    Next
                Next
            End If

            Dim maximum As Double = Math.Max(Math.Max(A, B), C)
            Dim minimum As Double = Math.Min(Math.Min(A, B), C)

            ' The difference between the most and least loaded phase is both stored and returned;
            ' a balanced result of 0 is not reused by later calls.
            m_Phasenschieflast_W = maximum - minimum
            Return m_Phasenschieflast_W

        End Function
        Public Function getVerschaltungen(Optional ByVal p_gruppieren As Boolean = False) As List(Of Verschaltung)
            ' With p_gruppieren, gruppieren() runs first and the field list itself is returned, so
            ' changes by the caller affect this object.
            If p_gruppieren = True Then gruppieren()

            Return m_listVerschaltungen
        End Function
        Public Function getErsteVerschaltungVonDerGruppe(ByVal p_GruppenID As Integer) As Verschaltung
            If Not m_listVerschaltungen Is Nothing Then
                For i As Integer = 0 To m_listVerschaltungen.Count - 1
                    ' The first wiring in list order that carries at least one module of the given
                    ' internal group wins; Nothing if none does.
                    If m_listVerschaltungen.Item(i).getAnzahlModuleAufInternerVerschaltungen(p_GruppenID) > 0 Then Return m_listVerschaltungen.Item(i)
                Next
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Sums the Anzahl of first- and second-stage module distributors of every wiring and
        ''' caches the total in m_AnzahlModulverteiler.
        ''' </summary>
        Public Function getAnzahlModulverteiler(Optional ByVal p_Neuberechnen As Boolean = False) As Integer
            If m_listVerschaltungen Is Nothing Then
                Return 0
            ElseIf (m_listVerschaltungen.Count > 0) = False Then
                Return 0
            ElseIf p_Neuberechnen = False AndAlso m_AnzahlModulverteiler > 0 Then
                Return m_AnzahlModulverteiler
            End If

            getAnzahlModulverteiler = 0
            For Each v As Verschaltung In m_listVerschaltungen
                If Not v.ModulverteilerStufe1 Is Nothing Then
                    getAnzahlModulverteiler += v.ModulverteilerStufe1.Anzahl
                End If
                If Not v.ModulverteilerStufe2 Is Nothing Then
                    getAnzahlModulverteiler += v.ModulverteilerStufe2.Anzahl
                End If
            Next

            Me.m_AnzahlModulverteiler = getAnzahlModulverteiler
        End Function

        Public Function getAnzahlWechselrichter() As Integer
            Try

                If m_listVerschaltungen Is Nothing Then
                    getAnzahlWechselrichter = 0
                    Exit Function
                End If
                ' Counts wirings, one inverter each, not distinct types and not weighted by the
                ' repetition factor.
                getAnzahlWechselrichter = m_listVerschaltungen.Count
            Catch ex As Exception
                getAnzahlWechselrichter = 0
            End Try
        End Function
        Public Function getAnzahlWechselrichterTypen(Optional ByVal p_Neuberechnen As Boolean = False) As Integer

            'keine Daten
            If m_listVerschaltungen Is Nothing Then Return 0

            If (m_listVerschaltungen.Count > 0) = False Then Return 0

            'Werte vorhanden
            If p_Neuberechnen = False AndAlso m_AnzahlWechselrichterTypen > 0 Then Return m_AnzahlWechselrichterTypen

            Dim listenname As New List(Of String)

            For Each v In m_listVerschaltungen

                If v Is Nothing OrElse v.Wechselrichter Is Nothing Then Continue For

                ' Types are compared as strings with List.Contains, so only exactly equal Typ
                ' values are merged.
                If listenname.Contains(v.Wechselrichter.Typ) = False Then
                    listenname.Add(v.Wechselrichter.Typ)
                End If
            Next

            m_AnzahlWechselrichterTypen = listenname.Count

            Return m_AnzahlWechselrichterTypen
        End Function
        Public Function getAnzahlPVModule(Optional ByVal p_Neuberechnen As Boolean = False) As Integer

            'Keine Module
            If m_listVerschaltungen Is Nothing Then Return 0

            'Wert schon vorhanden
            If p_Neuberechnen = False AndAlso m_AnzahlModule > 0 Then Return m_AnzahlModule

            'Neuberechnen
            getAnzahlPVModule = 0
            For i As Integer = 0 To m_listVerschaltungen.Count - 1
                ' Each wiring's module count is multiplied by how often that wiring occurs.
                ' Example: wirings with 12 and 10 modules occurring 3 and 1 times give 12*3 + 10*1
                ' = 46. The DirectCast requires Anschlussklemmen to be an
                ' Anschlussklemme.DataList, and p_Neuberechnen is passed on to its count.
                getAnzahlPVModule += DirectCast(m_listVerschaltungen.Item(i).Anschlussklemmen, Anschlussklemme.DataList).getAnzahlModule(p_Neuberechnen) * m_listVerschaltungenWieOft.Item(i)
            Next
            m_AnzahlModule = getAnzahlPVModule
        End Function
#End Region


    End Class

End Namespace
