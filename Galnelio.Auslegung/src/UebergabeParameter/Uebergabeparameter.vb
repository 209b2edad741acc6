' Bundles the inputs for several component searches, each carrying the inverter, the PV module and
' a candidate list, plus counts, limits or search settings. Each class has an empty constructor
' that leaves every field at its default and a full constructor that copies its arguments into
' public fields, so callers can either pass everything at once or fill the fields one by one.
' Lists and component objects are stored by reference. Only the module distributor bundle derives
' extra state: a divisor and a lookup key, both computed once in its full constructor.
Imports Galnelio.Interface
Imports System.Text

Namespace UebergabeParameter
    ''' <summary>
    ''' Input for the search over the disconnector list, sized by the connected inputs, the maximum
    ''' strings per input, the total strings and the modules per string.
    ''' </summary>
    Public Class UebergabeParamerter_DCFSuche

        Public m_listeVonFreischaltern As List(Of Elektrik.IFreischalter)
        Public m_Wechselrichter As Elektrik.IWechselrichter
        Public m_PVModul As Elektrik.IPVModul
        Public m_AnzahlBeschaltenerEingaenge As Int32
        Public m_AnzahlMaxStraengeEingang As Int32
        Public m_AnzahlStraengeGesamt As Int32
        Public m_AnzahlModuleProStrang As Int32
        ''' <summary>
        ''' Leaves the list and component fields Nothing and all counts at 0.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(ByVal p_listeVonFreischaltern As List(Of Elektrik.IFreischalter), ByVal p_Wechselrichter As Elektrik.IWechselrichter, ByVal p_PVModul As Elektrik.IPVModul, ByVal p_AnzahlBeschaltenerEingaenge As Int32, ByVal p_AnzahlMaxStraengeEingang As Int32, ByVal p_AnzahlStraengeGesamt As Int32, ByVal p_AnzahlModuleProStrang As Int32)
            Me.m_listeVonFreischaltern = p_listeVonFreischaltern
            Me.m_Wechselrichter = p_Wechselrichter
            Me.m_PVModul = p_PVModul
            Me.m_AnzahlBeschaltenerEingaenge = p_AnzahlBeschaltenerEingaenge
            Me.m_AnzahlMaxStraengeEingang = p_AnzahlMaxStraengeEingang
            Me.m_AnzahlStraengeGesamt = p_AnzahlStraengeGesamt
            Me.m_AnzahlModuleProStrang = p_AnzahlModuleProStrang
        End Sub

    End Class

    ''' <summary>
    ''' Describes the range the optimizer search works within: a temperature span and a minimum and
    ''' maximum module count; the constructor stores these without checking that min is below max.
    ''' </summary>
    Public Class UebergabeParamerter_DCOptimierer

        Public m_listeVonDCOptimierer As List(Of Elektrik.IDCOptimierer)
        Public m_Wechselrichter As Elektrik.IWechselrichter
        Public m_PVModul As Elektrik.IPVModul
        Public m_TempMin As Double
        Public m_TempMax As Double
        Public m_MinAnzahlModule As Int32
        Public m_MaxAnzahlModule As Int32
        Sub New()

        End Sub

        Sub New(ByVal p_listeVonDCOptimierer As List(Of Elektrik.IDCOptimierer), ByVal p_Wechselrichter As Elektrik.IWechselrichter, ByVal p_PVModul As Elektrik.IPVModul, ByVal p_TempMin As Double, ByVal p_TempMax As Double, ByVal p_MinAnzahlModule As Int32, ByVal p_MaxAnzahlModule As Int32)

            Me.m_listeVonDCOptimierer = p_listeVonDCOptimierer
            Me.m_Wechselrichter = p_Wechselrichter
            Me.m_PVModul = p_PVModul
            Me.m_TempMin = p_TempMin
            Me.m_TempMax = p_TempMax
            Me.m_MinAnzahlModule = p_MinAnzahlModule
            Me.m_MaxAnzahlModule = p_MaxAnzahlModule
        End Sub

    End Class

    ''' <summary>
    ''' Input for the module distributor search; unlike the other bundles, it precomputes a divisor
    ''' and a key from its fields.
    ''' </summary>
    Public Class UebergabeParamerter_ModulverteilerSuche

        Public m_ModulverteilerListe As List(Of Elektrik.IModulverteiler)
        Public m_Wechselrichter As Elektrik.IWechselrichter
        Public m_PVModul As Elektrik.IPVModul
        Public m_AnzahlBeschaltenerEingaengeMV As Int32
        Public m_AnzahlStraengeGesamt As Int32
        Public m_AnzahlModuleProStrang As Int32
        Public m_Stufe As Int32
        Public m_StufeEinsVonZweiStufen As Boolean
        Public m_Chance As Int32

        ''' <summary>Zur beschleuingung der Suche nach identischen Verteiler</summary>
        Public m_ModulverteilerKey As StringBuilder
        ''' <summary>
        ''' Divisor derived from m_AnzahlStraengeGesamt, at least 1; set only by the full
        ''' constructor.
        ''' </summary>
        Public m_teiler As Int32
        ''' <summary>
        ''' Leaves m_teiler at 0 and m_ModulverteilerKey Nothing, because both are computed only in
        ''' the full constructor.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(ByVal p_ModulverteilerListe As List(Of Elektrik.IModulverteiler), ByVal p_Wechselrichter As Elektrik.IWechselrichter, ByVal p_PVModul As Elektrik.IPVModul, ByVal p_AnzahlBeschaltenerEingaengeMV As Int32, ByVal p_AnzahlStraengeGesamt As Int32, ByVal p_AnzahlModuleProStrang As Int32, ByVal p_Stufe As Int32, ByVal p_StufeEinsVonZweiStufen As Boolean, ByVal p_Chance As Int32)
            Me.m_ModulverteilerListe = p_ModulverteilerListe
            Me.m_Wechselrichter = p_Wechselrichter
            Me.m_PVModul = p_PVModul
            Me.m_AnzahlBeschaltenerEingaengeMV = p_AnzahlBeschaltenerEingaengeMV
            Me.m_AnzahlStraengeGesamt = p_AnzahlStraengeGesamt
            Me.m_AnzahlModuleProStrang = p_AnzahlModuleProStrang
            Me.m_Stufe = p_Stufe
            Me.m_StufeEinsVonZweiStufen = p_StufeEinsVonZweiStufen
            Me.m_Chance = p_Chance

            ' Clamps to 1 so the division below cannot divide by zero; a total of 0 strings gives
            ' a divisor of 1.
            Me.m_teiler = Math.Max(Me.m_AnzahlStraengeGesamt, 1)

            ' The key joins the connected input count, the module article number and the inputs
            ' per string, with no separators between the parts.
            Me.m_ModulverteilerKey = New StringBuilder
            Me.m_ModulverteilerKey.Append(Me.m_AnzahlBeschaltenerEingaengeMV)
            ' Without a module the key holds only the two numbers.
            If (Me.m_PVModul IsNot Nothing) Then
                Me.m_ModulverteilerKey.Append(Me.m_PVModul.Artikelnummer)
            End If
            ' Inputs per string, rounded up: 7 inputs over 3 strings gives 7 / 3 = 2.33, so 3;
            ' with 0 strings the divisor is 1 and the part is 7.
            Me.m_ModulverteilerKey.Append(CInt(Math.Ceiling(Me.m_AnzahlBeschaltenerEingaengeMV / Me.m_teiler)))

        End Sub

    End Class

    ''' <summary>
    ''' Smallest bundle: the candidate cable list, the inverter, the module and the stage.
    ''' </summary>
    Public Class UebergabeParamerter_StrangkoppelleitungenSuche

        Public m_StrangkoppelleitungenListe As List(Of Elektrik.IStrangkoppelleitung)
        Public m_Wechselrichter As Elektrik.IWechselrichter
        Public m_PVModul As Elektrik.IPVModul
        Public m_Stufe As Int32

        Sub New()

        End Sub

        Sub New(ByVal p_StrangkoppelleitungenListe As List(Of Elektrik.IStrangkoppelleitung), ByVal p_Wechselrichter As Elektrik.IWechselrichter, ByVal p_PVModul As Elektrik.IPVModul, ByVal p_Stufe As Int32)
            Me.m_StrangkoppelleitungenListe = p_StrangkoppelleitungenListe
            Me.m_Wechselrichter = p_Wechselrichter
            Me.m_PVModul = p_PVModul
            Me.m_Stufe = p_Stufe
        End Sub

    End Class

    ''' <summary>
    ''' Input for the Y connector search: the candidate connections, the required connector type and
    ''' the same stage and chance values used by the module distributor bundle.
    ''' </summary>
    Public Class UebergabeParamerter_YSteckerSuche

        Public m_YSteckerListe As List(Of Elektrik.IVerbindung)
        Public m_Steckertyp As Typ.Stecker
        Public m_Wechselrichter As Elektrik.IWechselrichter
        Public m_PVModul As Elektrik.IPVModul
        Public m_Stufe As Int32
        Public m_Chance As Int32


        Sub New()

        End Sub

        Sub New(ByVal p_YSteckerListe As List(Of Elektrik.IVerbindung), ByVal p_Steckertyp As Typ.Stecker, ByVal p_Wechselrichter As Elektrik.IWechselrichter, ByVal p_PVModul As Elektrik.IPVModul, ByVal p_Stufe As Int32, ByVal p_Chance As Int32)
            Me.m_YSteckerListe = p_YSteckerListe
            Me.m_Steckertyp = p_Steckertyp
            Me.m_Wechselrichter = p_Wechselrichter
            Me.m_PVModul = p_PVModul
            Me.m_Stufe = p_Stufe
            Me.m_Chance = p_Chance
        End Sub

    End Class
End Namespace
