' Holds the inputs and switches for the wiring and accessory search as one object of public fields
' with defaults. getListeVerschaltungenMitZubehoer receives it as Object and casts it back to this
' class. From it, that routine reads the search helpers for Y-connectors, module distributors,
' string coupling cables and disconnectors, the flags for two-stage variants and a second pass,
' and the debug shift factor.
Imports System.Text
Imports Galnelio.Interface.Elektrik

Namespace MehrereDaecher.UebergabeParameter

    Public Class UebergabeParameter_getVerschaltungen

        ''' <summary>
        ''' Lists default to Nothing, so the caller must fill any list a step uses.
        ''' </summary>
        Public m_Wechselrichter As List(Of IWechselrichter) = Nothing
        Public m_Einstrahlung_W_pro_qm As Double = 1000
        Public m_minTemperatur_gradFuerMpp As Double = -10
        Public m_minTemperatur_gradFuerLeerlauf As Double = -10
        Public m_maxTemperatur_grad As Double = 70
        Public m_minLeistungsverhaeltinss_prozent As Double = 80
        Public m_maxLeistungsverhaeltinss_prozent As Double = 115
        Public m_ListeVonModulverteilern As List(Of IModulverteiler) = Nothing
        Public m_ListeVonVerbindern As List(Of IVerbindung) = Nothing
        Public m_listeVonFreischaltern As List(Of IFreischalter) = Nothing
        Public m_listeVonStrangkoppelleitung As List(Of IStrangkoppelleitung) = Nothing
        Public m_ModulverteilerBevorzugen As Boolean = False
        Public m_InitialwerteVerwenden As Boolean = True
        Public m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean = False
        Public m_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer) = Nothing
        Public m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer = 10
        ''' <summary>
        ''' Created here so each instance starts with its own cancel object; the accessory routine
        ''' checks Cancel() after each step and then returns Nothing.
        ''' </summary>
        Public m_AuslegungCancel As AuslegungCancel = New AuslegungCancel()
        Public m_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing
        Public m_schreibeDebugstringTechnischMoeglicheVerschaltungan As Boolean = False
        Public m_DebugstringVerschaltungenMitZubehoer As StringBuilder = Nothing
        Public m_schreibeDebugstringVerschaltungenMitZubehoer As Boolean = False
        Public m_IstStrangWechsleichterBeachten As Boolean = False
        Public m_AuselgungsVariante As Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante) = Nothing
        Public m_VerschiebungsFaktor As Double = 1
        ''' <summary>
        ''' DC disconnectors are only added when this is True and the disconnector list passed in is
        ''' not Nothing.
        ''' </summary>
        Public m_DCFreischaterVerwenden As Boolean = False
        Public m_getModulverteiler As Galnelio.Auslegung.Module.Suche.ModulverteilerSuche = Nothing
        Public m_getYStecker As Galnelio.Auslegung.Module.Suche.YSteckerSuche = Nothing
        Public m_getStrangkoppelleitungen As Galnelio.Auslegung.Module.Suche.StrangkoppelleitungenSuche = Nothing
        Public m_getFreischalter As Galnelio.Auslegung.Module.Suche.DCFSuche = Nothing
        ''' <summary>
        ''' Only when True does the accessory routine also try two-stage module distributors, after
        ''' the string coupling cable step.
        ''' </summary>
        Public m_ZweiStufigeModulverteilerZulaessig As Boolean = False
        ''' <summary>
        ''' When True, the accessory loop runs twice and passes the pass number to the Y-connector
        ''' and distributor steps.
        ''' </summary>
        Public m_ZweiteChanceZumFindenVonPereferieGeraete As Boolean = False
        Public m_ListeDachInfo As List(Of DachInfo) = Nothing
        Public m_ZweistufigeYSteckerZulaessig As Boolean = False
        Public m_listeVonDCOptmierer As List(Of IDCOptimierer) = Nothing
        Public m_getDCOptimierer As Galnelio.Auslegung.Module.Suche.DCOptimierer = Nothing
        Public m_Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double)) = Nothing
        Public m_UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double)) = Nothing
        Public m_generatroInstallation As Dictionary(Of String, Galnelio.Berechnung.Elektrik.Simulation.GeneratroInstallation) = Nothing

    End Class

End Namespace
