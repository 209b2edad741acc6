Imports Galnelio.Interface.Elektrik

Namespace Strangverschaltung
    ''' <summary>
    ''' Die Verschaltung eines Wechselrichters: welche Straenge mit wie vielen Modulen an welchem
    ''' MPP-Tracker (MPPT, ab 0) und welcher Anschlussklemme (ASK) haengen. Eine interne Verschaltung
    ''' ist eine Gruppe von Klemmen mit gleichem InterneVerschaltungsIndex (im Mehrdach-Fall ein Dach).
    ''' </summary>
    Public Interface IVerschaltung
        ''' <summary>
        ''' Holds the per-clamp records: strings, modules per string, tracker, internal index,
        ''' module and roof angles. The property is ReadOnly, so callers cannot replace the list
        ''' object through this interface.
        ''' </summary>
        ReadOnly Property Anschlussklemmen As Anschlussklemme.IDataList
        ''' <summary>
        ''' The inverter whose trackers the p_MPPT arguments below count, starting from 0.
        ''' </summary>
        ReadOnly Property Wechselrichter As IWechselrichter

        '--------------------------------------- je MPP-Tracker
        Function getPVModulAnMPPT(ByVal p_MPPT As Integer) As IPVModul
        Function getAnzahlStraengeAnMPPT(ByVal p_MPPT As Integer) As Integer
        Function getAnzahlModuleProStrangAnMPPT(ByVal p_MPPT As Integer) As Integer
        Function getAnzahlModuleAnMPPT(ByVal p_MPPT As Integer) As Integer
        ''' <summary>
        ''' Returns Double, while getAnzahlModuleProStrangAnMPPT returns Integer for the same
        ''' tracker argument. The type leaves room for a non-whole modules-per-string value.
        ''' </summary>
        Function getModuleProStringAmMPPT(ByVal p_mppt As Integer) As Double
        Function getStringsAmMPPT(ByVal p_mppt As Integer) As Integer
        Function getInterneVerschaltungIndexAnMPPT(ByVal p_MPPT As Integer) As Integer
        Function getDachVonMPPT(ByVal p_MPPT As Integer) As Integer
        Function getAusrichtungAnMPPT(ByVal p_MPPT As Integer) As Double
        Function getNeigungAnMPPT(ByVal p_MPPT As Integer) As Double
        ''' <summary>
        ''' Result is in kilowatts, like getGeneratorLeistungDerInternerVerschaltungen_kW for a
        ''' group of clamps.
        ''' </summary>
        Function getGeneratorLeistungAnMppt_kW(ByVal p_MPPT As Integer) As Double
        ''' <summary>
        ''' Counts only wired trackers. The two checks after it report, as True or False, the order
        ''' in which those trackers are wired.
        ''' </summary>
        Function getAnzahlBeschaltenerMPPT() As Integer
        Function sindMPPTAufeinanderfolgendBeschalten() As Boolean
        Function sindMPPTAbsteigendBeschalten() As Boolean

        '--------------------------------------- Daecher und Anschlussklemmen
        Function getDachVonASKIndex(ByVal p_ASKIndex As Integer) As Integer
        ''' <summary>
        ''' Die MPP-Tracker, an denen Module des Daches p_DachID haengen, als Text.
        ''' </summary>
        Function getMPPTVonDach(ByVal p_DachID As Integer) As String

        '--------------------------------------- gesamt
        Function getAnzahlStraengeGesamt() As Integer
        ''' <summary>
        ''' The module total is typed Double, although the per-tracker, per-group and per-clamp
        ''' module counts are Integer. Convert it before testing equality against sums of those
        ''' counts.
        ''' </summary>
        Function getModuleAnzahl() As Double
        Function getModulListe() As List(Of IPVModul)
        Function getGeneratorFlaeche_qm() As Double
        Function getAnzahlPereferieGeraete() As Integer
        ''' <summary>
        ''' When the caller omits p_Begrenzung, 0.7 is passed. Any other limit must be given
        ''' explicitly.
        ''' </summary>
        Function getProzentualeBegrenzungDerAcLeistungBezogenAufDcLeistung(Optional ByVal p_Begrenzung As Double = 0.7) As Double
        Function CosPhiWarnung() As Boolean
        ''' <summary>
        ''' p_MinTemperatur is Decimal, unlike the Double angles, areas and powers in this
        ''' interface. Callers holding a Double must convert it.
        ''' </summary>
        Function getAnzahlOptimizer(ByVal p_MinTemperatur As Decimal, ByVal p_DCOptimizer As IDCOptimierer) As Integer

        '--------------------------------------- interne Verschaltungen
        Function getInterneVerschaltungenString() As String
        ''' <summary>
        ''' The queries that follow take an internal-interconnection index: the grouping key each
        ''' clamp holds in InterneVerschaltungsIndex, not a position in the clamp array.
        ''' </summary>
        Function getAnzahlUnterschiedlicherInternerVerschaltungen() As Integer
        Function getAnzahlStaengeanInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getAnzahlMaxStaengeanInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getAnzahlMoudelProStrangAnInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getAnzahlMPPTAnInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getPVModulAnInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As IPVModul
        Function getAnzahlModuleAufInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getAnzahlASKMitInternenVerschaltungsindex(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getAnzahlLeistungsteileInternerVerschaltung(ByVal p_InternerVerschaltungsindex As Integer) As Integer
        Function getNeigungAnInternerVerschaltung(ByVal p_InternerVerschaltungsindex As Integer) As Double
        Function getAusrichtungAnInternerVerschaltung(ByVal p_InternerVerschaltungsindex As Integer) As Double
        Function getGeneratorFlaecheDerInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Double
        Function getGeneratorLeistungDerInternerVerschaltungen_kW(ByVal p_InternerVerschaltungsindex As Integer) As Double
        ''' <summary>
        ''' Besides the group index, the caller supplies the used and total power-stage counts, a
        ''' string-inverter flag and a power factor. Nothing here derives them from the clamps.
        ''' </summary>
        Function getLeistungsverhaeltnis(ByVal p_InternerVerschaltungsindex As Integer, ByVal p_AnzahlVonBenutzetenLeistungsteilen As Integer, ByVal p_AnzahlVonLeistungsteilenGesamt As Integer, ByVal p_IstStrangWechsleichterBeachten As Boolean, ByVal p_CosPhi As Double) As Double
        Function IstVerschaltungGleichVerschalten() As Boolean
        Function SindMaxUnterschiedlicheStraengeEnthalten(ByVal p_MaxAnz As Integer) As Boolean
        ''' <summary>
        ''' Returns a Boolean result, unlike the two Subs after it, which hand nothing back to the
        ''' caller.
        ''' </summary>
        Function SetzteInternenVerschaltungsindexGleich(ByVal p_InternerVerschaltungsindex As Integer) As Boolean
        ''' <summary>
        ''' Sets one clamp of a group, chosen by p_ASKIndex, to a string count, a modules-per-string
        ''' count, an azimuth, a tilt and a module type.
        ''' </summary>
        Sub setASKDerInternenVerschaltung(ByVal p_InternerVerschaltungsindex As Integer, ByVal p_ASKIndex As Integer, ByVal p_AnzahlStingsProASK As Integer, ByVal p_AnzahlModuleProStrang As Integer, ByVal p_ausrichtung As Double, ByVal p_neigung As Double, ByVal p_PVM As IPVModul)
        ''' <summary>
        ''' Takes a string total for the whole group instead of a clamp index. Which trackers
        ''' receive the strings is left to the implementation.
        ''' </summary>
        Sub VerteileStringsAufMPPTDerInternenVerschaltung(ByVal p_InternerVerschaltungsindex As Integer, ByVal p_AnzahlStings As Integer, ByVal p_AnzahlModuleProStrang As Integer, ByVal p_ausrichtung As Double, ByVal p_neigung As Double, ByVal p_PVM As IPVModul)
    End Interface

    Namespace Anschlussklemme
        ''' <summary>
        ''' The property is ReadOnly, but callers can still assign elements of the array it returns.
        ''' </summary>
        Public Interface IDataList
            ReadOnly Property Anschlussklemmen As IData()
        End Interface

        Public Interface IData
            ''' <summary>
            ''' Multiplied by AnzahlModuleProString to give getAnzahlModule. For example, 2 strings
            ''' of 10 modules give 20 modules on the clamp.
            ''' </summary>
            Property AnzahlStrings As Integer
            Property AnzahlModuleProString As Integer

            Property InterneVerschaltungsIndex As Integer

            ''' <summary>
            ''' Der MPP-Tracker (ab 0), an dem die Klemme liegt.
            ''' </summary>
            Property MPPT As Integer
            ''' <summary>
            ''' Each clamp holds a single module type, so every string counted on this clamp refers
            ''' to the same IPVModul.
            ''' </summary>
            Property PVModul As IPVModul
            ''' <summary>
            ''' Ausrichtung und Neigung des Daches der angeschlossenen Module in Grad.
            ''' </summary>
            Property Ausrichtung As Double
            Property Neigung As Double

            ''' <summary>
            ''' Module an der Klemme: AnzahlStrings * AnzahlModuleProString.
            ''' </summary>
            Function getAnzahlModule() As Integer
        End Interface
    End Namespace
End Namespace
