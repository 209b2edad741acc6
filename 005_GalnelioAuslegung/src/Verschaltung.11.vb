Imports Galnelio.[Interface]
Imports Galnelio.[Interface].Strangverschaltung
Imports Galnelio.[Interface].Elektrik
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.NVSpannung
Imports System.Xml.Serialization

Partial Public Class Verschaltung
    Implements IXmlSerializable
    Implements IVerschaltung
#Region "Public Methods"
    Public Function CheckStrom(p_MaxTemperaturGrad As Double, p_EinstrahlungWProQm As Double, ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante) As Boolean Implements IVerschaltung.CheckStrom
        Dim anzahlModuleProStrangAnMppt As Integer
        Dim strangStrom As Decimal
        Dim allgMeth As New MehrereDaecher.AllgemeineMethoden

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppt - 1
            Dim modul As IPVModul = Me.getModulVonMppt(i)
            ' Trackers without a module are skipped, so they never make the check fail.
            If modul Is Nothing Then
                Continue For
            End If

            anzahlModuleProStrangAnMppt = Me.getMaxAnzahModulelProStrangAnMppt(i)

            ' Isc is scaled from the 25 °C and 1000 W/m² reference to the given temperature and
            ' irradiance, then multiplied by the largest module count of any string on this
            ' tracker.
            strangStrom = VerhalteModulStromBeiTemp(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), modul.TkIsc, modul.Isc, 25, 1000) * anzahlModuleProStrangAnMppt

            If p_AuslegungsVariante = [Enum].AuslegungsVariante.KOSTALNeueGeneration Then
                ' The new-generation variant replaces the value from the line above and starts
                ' from IscMax instead of Isc.
                strangStrom = VerhalteModulStromBeiTempNeueGeneration(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), modul.TkIsc, modul.IscMax, 25, 1000) * anzahlModuleProStrangAnMppt
            End If

            ' Layouts allowed for SMA Sunny High Power are checked against short-circuit current
            ' plus reserve. All others are checked against the maximum input current.
            If allgMeth.IstVerschaltungFuerSMAsunnyHighPowerZulaessig(Me) Then
                If strangStrom > Me.Wechselrichter.ListMPPTracker(i).MaxKurzschlussstrom + Me.Wechselrichter.ListMPPTracker(i).Stromreserve Then
                    Return False
                End If
            Else
                If strangStrom > Me.Wechselrichter.ListMPPTracker(i).MaxEingangsstrom Then
                    Return False
                End If
            End If

        Next

        ' Also true when the inverter has no trackers.
        Return True
    End Function
    Public Function getInterneVerschaltungenString() As String Implements IVerschaltung.getInterneVerschaltungenString
        Dim strangBelegung As New Generic.List(Of Integer)
        For Each anschluss As Anschlussklemme.Data In Me.Anschlussklemmen.Liste
            If anschluss Is Nothing Then
                Continue For
            End If
            ' Each terminal is listed once, however many entries use it.
            If strangBelegung.Contains(anschluss.Klemme) Then
                Continue For
            End If
            strangBelegung.Add(anschluss.Klemme)
        Next

        ' For example, terminals 3, 1, 3 give "1" & Chr(13) & "3" & Chr(13). An empty list gives
        ' an empty string.
        strangBelegung.Sort()

        Dim ergebnis As String = String.Empty
        For Each klemme As Integer In strangBelegung
            ergebnis = ergebnis & CStr(klemme) & Chr(13)
        Next

        Return ergebnis
    End Function
    Public Function getAnzahlOptimizer(ByVal p_MinTemperatur As Decimal, ByVal p_DCOptimizer As IDCOptimierer) As Integer Implements IVerschaltung.getAnzahlOptimizer
        Dim modulProStrang As Integer
        Dim alleModule As Integer
        Dim maxModule As Integer
        Dim minModule As Integer
        Dim modul As IPVModul
        Dim anzahlProStrang As Integer

        If Me.Anschlussklemmen Is Nothing Then
            Return 0
        End If

        If Me.Anschlussklemmen.Liste Is Nothing Then
            Return 0
        End If

        If Me.Anschlussklemmen.Liste.GetLength(0) < 1 Then
            Return 0
        End If

        ' Integer.MaxValue marks that no string has been seen yet. The check below returns 0 in
        ' that case.
        modulProStrang = Integer.MaxValue
        alleModule = 0

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppt - 1
            modul = Me.getModulVonMppt(i)
            Dim leerlaufspannung As Decimal = modul.getLeerlaufspannung(p_MinTemperatur, 1000, True)

            minModule = p_DCOptimizer.MinAnzahlModuleProStrang
            maxModule = p_DCOptimizer.MaxAnzahlModuleProStrang

            ' Single-phase inverters use the optimizer's single-phase string limits.
            If Me.Wechselrichter.AnzahlPhasen = 1 Then
                maxModule = p_DCOptimizer.MaxAnzahlModuleProStrangEinphasig
                minModule = p_DCOptimizer.MinAnzahlModuleProStrangEinphasig
            End If

            For Each klemmen As Anschlussklemme.Data In Me.Anschlussklemmen.Liste
                anzahlProStrang = klemmen.AnzahlModule

                If anzahlProStrang <= 0 Then
                    Continue For
                End If

                If klemmen.Mppt <> i Then
                    Continue For
                End If

                If p_DCOptimizer.MaxAnzahlModuleProOptimizer > 1 Then
                    ' Carries the smallest modules-per-optimizer value across all strings seen so
                    ' far.
                    modulProStrang = Math.Min(p_DCOptimizer.MaxAnzahlModuleProOptimizer, modulProStrang)

                    If anzahlProStrang < minModule * modulProStrang Then
                        modulProStrang = 0
                    ElseIf anzahlProStrang <= maxModule * modulProStrang Then
                        If anzahlProStrang / modulProStrang > maxModule Then
                            modulProStrang = 1
                        End If
                        If anzahlProStrang / modulProStrang < minModule Then
                            modulProStrang = 0
                        End If
                    Else
                        modulProStrang = 0
                    End If
                Else
                    If anzahlProStrang < minModule Then
                        modulProStrang = 0
                    ElseIf anzahlProStrang <= maxModule Then
                        modulProStrang = Math.Min(anzahlProStrang, 1)
                    Else
                        modulProStrang = 0
                    End If
                End If

                ' Only strings with modules on an existing tracker add to the total.
                alleModule = alleModule + anzahlProStrang
            Next
        Next

        ' A string outside the optimizer's module limits sets this to 0, and then no count is
        ' returned.
        If modulProStrang = 0 Then
            Return 0
        End If

        If modulProStrang = Integer.MaxValue Then
            Return 0
        End If

        ' Rounds up so a partly filled optimizer still counts. For example, 23 modules at 2 per
        ' optimizer gives Ceiling(11.5) = 12.
        Return CInt(Math.Ceiling(alleModule / modulProStrang))

    End Function
    Public Function getMaxAnzahModulelProStrangAnMpptMitDCOptimizer(ByVal p_Mppt As Integer, ByVal p_MaxLV_Prozent As Decimal) As Integer
        Dim anzahlModule As Integer
        Dim DCOpt As IDCOptimierer
        Dim i As Integer
        Dim mstrom As Double
        Dim anz As Double
        Dim io As Double
        Dim modul As IPVModul

        If Me.DCOptimierer Is Nothing Then
            Return 0
        End If

        If Me.DCOptimierer.Optimierer Is Nothing Then
            Return 0
        End If

        DCOpt = Me.DCOptimierer.Optimierer

        modul = Me.getModulVonMppt(p_Mppt)

        io = DCOpt.Strom
        If Me.Wechselrichter.AnzahlPhasen = 1 Then
            ' Single-phase inverters are limited by the optimizer's reverse current.
            io = DCOpt.ReversStrom
        End If

        anzahlModule = Me.getMaxAnzahModulelProStrangAnMppt(p_Mppt)

        ' The tracker's share of total current, scaled by the percentage.
        mstrom = Me.getGesamtstrom(Me.Modultyp, True) / Me.Wechselrichter.AnzahlMppt * CDbl(p_MaxLV_Prozent) / 100

        ' The per-module share is capped at the optimizer's current.
        anz = Math.Min(mstrom / anzahlModule, io)

        ' For example, 9 A over an Imp of 4 A gives Floor(2.25) = 2 modules.
        i = CInt(Math.Floor(anz / CDbl(modul.Imp)))

        Return i

    End Function
    Public Function sindAlleMPPTBeschalten() As Boolean
        If Me.Anschlussklemmen Is Nothing Then
            Return False
        End If

        If Me.Anschlussklemmen.Liste Is Nothing Then
            Return False
        End If

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppt - 1
            ' One tracker with no string modules makes the whole wiring incomplete.
            If Me.getAnzahlStrangModuleProMppt(i) = 0 Then
                Return False
            End If
        Next

        Return True
    End Function
#End Region
End Class
