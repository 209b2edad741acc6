' Checks a PV string layout against the inverter limits, one MPP tracker at a time. Module and
' inverter ratings are read once, and modules per string and string counts are collected for every
' tracker. Each tracker then gets three temperature-corrected MPP string voltages, a
' temperature-corrected open-circuit string voltage and a summed short-circuit current, each
' marked FEHLER when it is out of range. Results are appended in tracker order, so index i of
' every Ergebnis list belongs to tracker i.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung.Elektrik

Namespace VerschaltungBerechnung
Public Class Controller

    Public Shared Function berechne(p_Parameter As Parameter) As Ergebnis
        Dim resultat As New Ergebnis
        ' Without a Verschaltung the caller gets Nothing instead of an empty Ergebnis.
        If p_Parameter.Verschaltung Is Nothing Then
            Return Nothing
        End If
        Dim wechselrichter As IWechselrichter = p_Parameter.Verschaltung.Wechselrichter
        Dim pvModul As IPVModul = p_Parameter.Verschaltung.PVModul
        Dim umpp As Double = CDbl(pvModul.Umpp_V)
        Dim uoc As Double = CDbl(pvModul.Uoc_V)
        Dim isc As Double = CDbl(pvModul.Isc_A)
        Dim minMppSpannung As Double = CDbl(wechselrichter.UmppMin_V)
        Dim maxMppSpannung As Double = CDbl(wechselrichter.UmppMax_V)
        ' The open-circuit limit is the lower of the two ratings, e.g. an inverter maximum of 1000
        ' V and a module system maximum of 1500 V gives 1000 V.
        Dim maxSpannung As Double = CDbl(Math.Min(wechselrichter.UdcMax_V, pvModul.UmaxSystem_V))
        ' The current limit is taken from each tracker in turn inside the loop.
        Dim maxStromMppt As Double = CDbl(wechselrichter.ListMPPTracker(0).IdcMax_A)
        ' The tracker count drives both loops, and the same index is passed to the terminal
        ' queries and to ListMPPTracker.
        Dim maxAnzahlMppt As Integer = wechselrichter.ListMPPTracker.Count
        Dim tkUmpp As Double = CDbl(pvModul.TK_Umpp_VproK)
        Dim tkUoc As Double = CDbl(pvModul.TK_Uoc_VproK)
        Dim listOfAnzahlStraenge As New List(Of Integer)
        Dim listOfAnzahlModuleProString As New List(Of Integer)

        For mppt As Integer = 0 To maxAnzahlMppt - 1
            listOfAnzahlModuleProString.Add(p_Parameter.Verschaltung.ArrAnschlussklemmen.getAnzahlModuleProString(mppt))
            listOfAnzahlStraenge.Add(p_Parameter.Verschaltung.ArrAnschlussklemmen.getAnzahlStraenge(mppt))
        Next

        For mppt As Integer = 0 To maxAnzahlMppt - 1
            Dim mppSpannungBeiTemp1 As New Data
            ' The module MPP voltage is corrected from 25 to the first temperature and multiplied
            ' by the modules per string to give the string voltage.
            mppSpannungBeiTemp1.Wert = ModAllgemein.getTemperaturabhaenigenWert(umpp, tkUmpp, p_Parameter.TemperaturFuerMppSpannung1, 25) * listOfAnzahlModuleProString(mppt)
            ' A tracker with zero modules or zero strings is never flagged, even though its value
            ' of 0 is below the MPP minimum.
            If (mppSpannungBeiTemp1.Wert > maxMppSpannung OrElse mppSpannungBeiTemp1.Wert < minMppSpannung) AndAlso listOfAnzahlModuleProString(mppt) > 0 AndAlso listOfAnzahlStraenge(mppt) > 0 Then
                mppSpannungBeiTemp1.Status = Status.FEHLER
            End If

            Dim mppSpannungBeiTemp2 As New Data
            mppSpannungBeiTemp2.Wert = ModAllgemein.getTemperaturabhaenigenWert(umpp, tkUmpp, p_Parameter.TemperaturFuerMppSpannung2, 25) * listOfAnzahlModuleProString(mppt)
            If (mppSpannungBeiTemp2.Wert > maxMppSpannung OrElse mppSpannungBeiTemp2.Wert < minMppSpannung) AndAlso listOfAnzahlModuleProString(mppt) > 0 AndAlso listOfAnzahlStraenge(mppt) > 0 Then
                mppSpannungBeiTemp2.Status = Status.FEHLER
            End If

            Dim mppSpannungBeiTemp3 As New Data
            mppSpannungBeiTemp3.Wert = ModAllgemein.getTemperaturabhaenigenWert(umpp, tkUmpp, p_Parameter.TemperaturFuerMppSpannung3, 25) * listOfAnzahlModuleProString(mppt)
            If (mppSpannungBeiTemp3.Wert > maxMppSpannung OrElse mppSpannungBeiTemp3.Wert < minMppSpannung) AndAlso listOfAnzahlModuleProString(mppt) > 0 AndAlso listOfAnzahlStraenge(mppt) > 0 Then
                mppSpannungBeiTemp3.Status = Status.FEHLER
            End If

            Dim leerlaufSpannung As New Data
            leerlaufSpannung.Wert = ModAllgemein.getTemperaturabhaenigenWert(uoc, tkUoc, p_Parameter.TemperaturFuerLeerLaufSpannung, 25) * listOfAnzahlModuleProString(mppt)
            ' Only the upper limit applies to the open-circuit voltage.
            If leerlaufSpannung.Wert > maxSpannung AndAlso listOfAnzahlModuleProString(mppt) > 0 AndAlso listOfAnzahlStraenge(mppt) > 0 Then
                leerlaufSpannung.Status = Status.FEHLER
            End If

            Dim strom As New Data
            ' Parallel strings add their currents with no temperature correction, e.g. 10 A per
            ' module with 3 strings gives 30 A.
            strom.Wert = isc * listOfAnzahlStraenge(mppt)
            ' The limit of the current tracker replaces the value read from tracker 0.
            maxStromMppt = CDbl(wechselrichter.ListMPPTracker(mppt).IdcMax_A)
            If strom.Wert > maxStromMppt AndAlso listOfAnzahlModuleProString(mppt) > 0 AndAlso listOfAnzahlStraenge(mppt) > 0 Then
                strom.Status = Status.FEHLER
            End If

            resultat.MPPSpannungBeiTemp1.Add(mppSpannungBeiTemp1)
            resultat.MPPSpannungBeiTemp2.Add(mppSpannungBeiTemp2)
            resultat.MPPSpannungBeiTemp3.Add(mppSpannungBeiTemp3)
            resultat.LeerlaufSpannung.Add(leerlaufSpannung)
            resultat.Strom.Add(strom)
        Next

        Return resultat
    End Function
End Class
End Namespace
