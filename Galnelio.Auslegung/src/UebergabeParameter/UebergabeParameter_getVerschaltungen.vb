' Holds the input settings for laying out interconnections on a single roof. It extends the
' multi-roof parameter type with the module, count, tilt and orientation fields, and its
' constructor gives both the inherited and the new settings starting values, so a caller overrides
' only what differs. List, lookup and debug-string fields start as Nothing.
Option Strict On
Namespace UebergabeParameter


    Public Class UebergabeParameter_getVerschaltungen
        Inherits MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen

        ' Einzeldach: Modul, Anzahl und Lage des Daches; alle weiteren Felder erbt die Klasse vom Parameterobjekt der Mehrdachauslegung.
        Public m_PVModul As [Interface].Elektrik.IPVModul

        Public m_anz As Integer
        Public m_Neigung As Double
        Public m_Ausrichtung As Double

        Public Sub New()

            Me.m_PVModul = Nothing
            Me.m_Wechselrichter = Nothing

            ' The two lower temperature limits are separate fields, so they can be changed
            ' independently even though both default to -10.
            Me.m_minTemperatur_gradFuerMpp = -10.0
            Me.m_minTemperatur_gradFuerLeerlauf = -10.0

            Me.m_maxTemperatur_grad = 70.0

            ' With the next line, this gives a default window of 80 to 115.
            Me.m_minLeistungsverhaeltinss_prozent = 80.0
            Me.m_maxLeistungsverhaeltinss_prozent = 115.0

            Me.m_Einstrahlung_W_pro_qm = 1000.0

            Me.m_anz = 0
            Me.m_ListeVonModulverteilern = Nothing
            Me.m_ListeVonVerbindern = Nothing
            Me.m_listeVonFreischaltern = Nothing
            Me.m_listeVonStrangkoppelleitung = Nothing

            Me.m_ModulverteilerBevorzugen = False

            Me.m_InitialwerteVerwenden = True

            Me.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = False
            Me.m_AbWievielStringsProASKModulverteilerNotwendig = Nothing
            Me.m_MaxAnzahlKnotenpunkteStrangkoppelleitung = 10
            ' Tilt and orientation default to 30 and 180 until a caller sets the roof's own
            ' values.
            Me.m_Neigung = 30.0
            Me.m_Ausrichtung = 180.0

            ' Each new parameter object gets its own AuslegungCancel, so instances share cancel
            ' state only if a caller assigns the same object to several of them.
            Me.m_AuslegungCancel = New MehrereDaecher.UebergabeParameter.AuslegungCancel

            Me.m_schreibeDebugstringTechnischMoeglicheVerschaltungan = False
            Me.m_DebugstringTechnischMoeglicheVerschaltungen = Nothing
            Me.m_schreibeDebugstringVerschaltungenMitZubehoer = False
            Me.m_DebugstringVerschaltungenMitZubehoer = Nothing

            Me.m_IstStrangWechsleichterBeachten = False

            Me.m_VerschiebungsFaktor = 1.0

            Me.m_AuselgungsVariante = Nothing

            Me.m_DCFreischaterVerwenden = False

            ' These four m_get fields stay Nothing until a caller assigns them.
            Me.m_getModulverteiler = Nothing
            Me.m_getFreischalter = Nothing
            Me.m_getYStecker = Nothing
            Me.m_getStrangkoppelleitungen = Nothing

            Me.m_ZweiStufigeModulverteilerZulaessig = False
            Me.m_ZweiteChanceZumFindenVonPereferieGeraete = False

        End Sub

    End Class
 
End Namespace
