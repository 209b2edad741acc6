Imports System.Text
Imports Galnelio.Interface.Elektrik

Partial Public Class TechnischeGrenzen

    ''' <summary>
    ''' Bezugsleistung des Wechselrichters für das Leistungsverhältnis: eine vorgegebene Bezugsleistung (My.Settings) hat Vorrang;
    ''' sonst bei beachteten Strangwechselrichtern die AC-Nennleistung, bei den übrigen die DC-Nennleistung, ohne diese Regel die
    ''' AC-Nennleistung. AC-Leistung wird mit dem Verschiebungsfaktor (cos phi) in Wirkleistung umgerechnet.
    ''' </summary>
    Protected Function berechneBezugsleistung(ByVal p_VerschiebungsFaktor As Double, ByVal p_IstStrangWechsleichterBeachten As Boolean, ByVal p_Wechselrichter As IWechselrichter) As Double
        If My.Settings.Bezugsleistung_W > 0D Then
            Return CDbl(My.Settings.Bezugsleistung_W)
        End If
        If p_VerschiebungsFaktor <= 0 OrElse p_VerschiebungsFaktor > 1 Then
            p_VerschiebungsFaktor = 1
        End If
        If p_IstStrangWechsleichterBeachten AndAlso Not p_Wechselrichter.istStrangWechselrichter AndAlso p_Wechselrichter.PdcNenn_W > 0D Then
            Return CDbl(p_Wechselrichter.PdcNenn_W)
        End If
        Return CDbl(p_Wechselrichter.PacNenn_VA) * p_VerschiebungsFaktor
    End Function

    ''' <summary>
    ''' True für die Auslegungsvarianten der Kostal-Wechselrichter.
    ''' </summary>
    Protected Shared Function IstKostalVariante(ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante) As Boolean
        Return p_AuslegungsVariante = [Enum].AuslegungsVariante.KostalStandard OrElse p_AuslegungsVariante = [Enum].AuslegungsVariante.KostalBA OrElse
               p_AuslegungsVariante = [Enum].AuslegungsVariante.KostalEPC OrElse p_AuslegungsVariante = [Enum].AuslegungsVariante.KostalEPCmitMischen OrElse
               p_AuslegungsVariante = [Enum].AuslegungsVariante.KOSTALNeueGeneration
    End Function

    ''' <summary>
    ''' KACO-Standardgeräte: es gelten die allgemeinen Grenzen (Spannungsfenster, Ströme je MPP-Tracker, Leistungsverhältnis).
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungKacoStandart(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        calcTechnischeGrenzenDerVerschaltungAllgemein(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)
    End Sub

    ''' <summary>
    ''' Power-One-Standardgeräte: es gelten die allgemeinen Grenzen (Spannungsfenster, Ströme je MPP-Tracker, Leistungsverhältnis).
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungPowerOneStandard(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        calcTechnischeGrenzenDerVerschaltungAllgemein(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)
    End Sub

End Class
