' Checks a string layout against the inverter's MPP trackers: permitted string current, DC
' optimizer counts, and whether every tracker is in use. Most methods loop over tracker indexes 0
' to AnzahlMppTracker - 1 and take each tracker's module from getPVModulAnMPPT. The terminal array
' m_arrAnschlussklemmen is the shared state that the string and module counts come from. The
' methods are independent of each other and need no particular call order.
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
    ''' <summary>
    ''' For each tracker that has a module, scales Isc from the 25 degree, 1000 W/m² reference to
    ''' the given temperature and irradiance. It multiplies that by getAnzahlModuleProStrangAnMPPT
    ''' and returns False at the first tracker over its limit.
    ''' </summary>
    Public Function CheckStrom(p_MaxTemperaturGrad As Double, p_EinstrahlungWProQm As Double, ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante) As Boolean
        Dim anzahlModuleProStrangAnMppt As Integer
        Dim strangStrom As Decimal
        Dim allgMeth As New MehrereDaecher.AllgemeineMethoden

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppTracker - 1
            Dim modul As IPVModul = Me.getPVModulAnMPPT(i)
            If modul Is Nothing Then
                Continue For
            End If

            anzahlModuleProStrangAnMppt = Me.getAnzahlModuleProStrangAnMPPT(i)

            strangStrom = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), modul.TK_Isc_AproK, modul.Isc_A, 25, 1000) * anzahlModuleProStrangAnMppt

            If p_AuslegungsVariante = [Enum].AuslegungsVariante.KOSTALNeueGeneration Then
                strangStrom = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), modul.TK_Isc_AproK, modul.Isc_A, 25, 1000) * anzahlModuleProStrangAnMppt
            End If

            ' The limit is the tracker's IscMax_A when AllgemeineMethoden accepts this layout,
            ' otherwise IdcMax_A. The comparison is strict, so a current equal to the limit
            ' passes.
            If allgMeth.IstVerschaltungFuerSMAsunnyHighPowerZulaessig(Me) Then
                If strangStrom > Me.Wechselrichter.ListMPPTracker(i).IscMax_A Then
                    Return False
                End If
            Else
                If strangStrom > Me.Wechselrichter.ListMPPTracker(i).IdcMax_A Then
                    Return False
                End If
            End If

        Next

        ' Also reached when no tracker has a module.
        Return True
    End Function
    ''' <summary>
    ''' Builds the distinct InterneVerschaltungsIndex values of all non-null terminals, sorted
    ''' ascending, each followed by a carriage return. For example, indexes 2, 0, 2 give "0", CR,
    ''' "2", CR. With no terminals the result is String.Empty.
    ''' </summary>
    Public Function getInterneVerschaltungenString() As String Implements IVerschaltung.getInterneVerschaltungenString
        Dim strangBelegung As New Generic.List(Of Integer)
        For Each anschluss As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
            If anschluss Is Nothing Then
                Continue For
            End If
            If strangBelegung.Contains(anschluss.InterneVerschaltungsIndex) Then
                Continue For
            End If
            strangBelegung.Add(anschluss.InterneVerschaltungsIndex)
        Next

        strangBelegung.Sort()

        Dim ergebnis As String = String.Empty
        For Each klemme As Integer In strangBelegung
            ergebnis = ergebnis & CStr(klemme) & Chr(13)
        Next

        Return ergebnis
    End Function
    ''' <summary>
    ''' Works out how many optimizers are needed: the total module count of all assigned strings
    ''' divided by the modules per optimizer, rounded up. modulProStrang starts at Integer.MaxValue
    ''' to mean that no string has been seen yet. It only shrinks, and once a string is out of range
    ''' it stays 0, so the result is 0.
    ''' </summary>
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

        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return 0
        End If

        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If

        modulProStrang = Integer.MaxValue
        alleModule = 0

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppTracker - 1
            modul = Me.getPVModulAnMPPT(i)
            ' Trackers without a module are skipped, as in CheckStrom.
            If modul Is Nothing Then
                Continue For
            End If
            Dim leerlaufspannung As Decimal = modul.getUoc_V(p_MinTemperatur, 1000, True)

            ' Three-phase limits apply unless the inverter feeds a single phase.
            minModule = p_DCOptimizer.DCO_pro_Strang_Min_3Phasig
            maxModule = p_DCOptimizer.DCO_pro_Strang_Max_3Phasig

            If Me.Wechselrichter.AnzahlEinspeisePhasen = 1 Then
                maxModule = p_DCOptimizer.DCO_pro_Strang_Max_1Phasig
                minModule = p_DCOptimizer.DCO_pro_Strang_Min_1Phasig
            End If

            For Each klemmen As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
                anzahlProStrang = klemmen.getAnzahlModule

                ' Strings without modules are neither range-checked nor added to the total.
                If anzahlProStrang <= 0 Then
                    Continue For
                End If

                ' Each terminal is evaluated only in the pass for the tracker named in its Mppt.
                If klemmen.Mppt <> i Then
                    Continue For
                End If

                ' For example, with MaxAnzahlPVModule 2, limits 8 to 25 and a 20-module string:
                ' modulProStrang becomes 2 and 20 lies between 16 and 50, so it stays 2. The
                ' result is Ceiling(20 / 2) = 10. A 5-module string falls below 16 and forces 0.
                If p_DCOptimizer.MaxAnzahlPVModule > 1 Then
                    modulProStrang = Math.Min(p_DCOptimizer.MaxAnzahlPVModule, modulProStrang)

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
                    ' With one module per optimizer, the string length itself must lie within the
                    ' limits.
                    If anzahlProStrang < minModule Then
                        modulProStrang = 0
                    ElseIf anzahlProStrang <= maxModule Then
                        modulProStrang = Math.Min(modulProStrang, 1)
                    Else
                        modulProStrang = 0
                    End If
                End If

                alleModule = alleModule + anzahlProStrang
            Next
        Next

        If modulProStrang = 0 Then
            Return 0
        End If

        ' No tracker contributed a string, so the sentinel is never used as a divisor.
        If modulProStrang = Integer.MaxValue Then
            Return 0
        End If

        Return CInt(Math.Ceiling(alleModule / modulProStrang))

    End Function
    ''' <summary>
    ''' Returns 0 without an optimizer. The current budget is the string count times Impp, divided
    ''' by the tracker count and scaled by the percentage. The per-module share of that budget is
    ''' capped at io, then divided by the tracker module's Impp and floored. For example, 4 strings,
    ''' Impp 10, 1 tracker, 100 % and 2 modules give 40, then 20, capped to an io of 15, so the
    ''' result is Floor(1.5) = 1.
    ''' </summary>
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

        modul = Me.getPVModulAnMPPT(p_Mppt)

        io = DCOpt.Ausgangsstrom_Max_Ampere
        If Me.Wechselrichter.AnzahlEinspeisePhasen = 1 Then
            ' Single-phase inverters take the optimizer's Eingangstrom_Max_Volt value as io.
            io = DCOpt.Eingangstrom_Max_Volt
        End If

        anzahlModule = Me.getAnzahlModuleProStrangAnMPPT(p_Mppt)

        mstrom = (Me.m_arrAnschlussklemmen.getAnzahlStraenge() * CDbl(Me.PVModul.Impp_A)) / Me.Wechselrichter.AnzahlMppTracker * CDbl(p_MaxLV_Prozent) / 100

        ' A module count of 0 makes the Double quotient infinite, so io is taken.
        anz = Math.Min(mstrom / anzahlModule, io)

        i = CInt(Math.Floor(anz / CDbl(modul.Impp_A)))

        Return i

    End Function
    ''' <summary>
    ''' True only if every tracker index has at least one module. With zero trackers the loop is
    ''' empty and True results.
    ''' </summary>
    Public Function sindAlleMPPTBeschalten() As Boolean
        If Me.Anschlussklemmen Is Nothing Then
            Return False
        End If

        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return False
        End If

        For i As Integer = 0 To Me.Wechselrichter.AnzahlMppTracker - 1
            If Me.getAnzahlModuleAnMPPT(i) = 0 Then
                Return False
            End If
        Next

        Return True
    End Function
#End Region
End Class
