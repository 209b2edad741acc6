/*
 * Runs the photovoltaic layout search over all roof sections and keeps the resulting combination
 * list for later edits. Change events from the event aggregator set a recompute flag, and
 * StarteAuslegung only runs a search while that flag is set; while SetLoading(true) is in effect
 * those same handlers clear the flag instead. StarteAuslegung builds its parameter object from the
 * management service's current site, inverter list and roof list. It runs the scaling search, and
 * if that returns null it falls back to one default wiring per roof. VerschalteNach and
 * SetVerschaltungInKombination work on entry 0 of the list stored through SetKombination, so that
 * list must be set before either is called.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.ergebnis.attached;
using omron.ergebnis.localization;
using omron.styles;
using Galnelio.Auslegung;
using Galnelio.Auslegung.Enum;
using Galnelio.Auslegung.Kombination;
using Galnelio.Auslegung.MehrereDaecher;
using Galnelio.Auslegung.MehrereDaecher.UebergabeParameter;
using Galnelio.Auslegung.Module;
using static Galnelio.Auslegung.Module.Filter;
using static Galnelio.Auslegung.Module.Suche;
using Galnelio.Auslegung.UebergabeParameter;
using Galnelio.Interface.Artikel;
using Galnelio.Interface.Elektrik;
using UebergabeParameter_getKombinationen = Galnelio.Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getKombinationen;
using UebergabeParameter_getVerschaltungen = Galnelio.Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen;

namespace omron.ergebnis.services
{
    /// <summary>
    /// Holds the recompute flag shared between the event handlers and StarteAuslegung, and the
    /// combination list that the editing methods read and change.
    /// </summary>
    internal class AuslegungsService : IAuslegungsService
    {
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IErgebnisOberflaecheService m_ErgebnisOberflaecheService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Set only through SetLoading. While it is true, every change handler writes false to the
        /// recompute flag, so events raised during a project load never trigger a new search and
        /// also cancel a search that was already pending.
        /// </summary>
        private bool m_Loading;
        /// <summary>
        /// Starts true, so the first StarteAuslegung call always searches. StarteAuslegung clears
        /// it on both of its result paths, and the change handlers set it again.
        /// </summary>
        private bool m_AuslegungNeuBerechnenNotwendig = true;
        /// <summary>
        /// Combination list set by SetKombination. VerschalteNach and SetVerschaltungInKombination
        /// read its entry 0, so they throw a NullReferenceException while it is still null.
        /// </summary>
        private DataList m_ListeKombinationen;

        public AuslegungsService(IErgebnisOberflaecheService p_ErgebnisOberflaecheService, IUnityContainer p_UnityContainer,
                                 IVerwaltungsService p_VerwaltungsService, IEventAggregator p_EventAggregator)
        {
            m_VerwaltungsService = p_VerwaltungsService;
            m_ErgebnisOberflaecheService = p_ErgebnisOberflaecheService;
            m_EventAggregator = p_EventAggregator;
            m_UnityContainer = p_UnityContainer;

            // Static assignment, so NachverschaltenSelectionChanged uses the aggregator of the
            // most recently constructed service.
            NachverschaltenSelectionChanged.EventAggregator = p_EventAggregator;

            // Each subscription below routes one kind of change into the recompute flag; none of
            // them runs a search itself.
            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(AuslegungNeuBerechnenNotwendig);
            m_EventAggregator.GetEvent<GeneratorChangedEvent>().Subscribe(GeneratorChanged);
            m_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Subscribe(LandChanged);
            m_EventAggregator.GetEvent<OrtAuswahlChangedEvent>().Subscribe(OrtChanged);
            m_EventAggregator.GetEvent<WechselrichterAuswahlChangedEvent>().Subscribe(WechselrichterAuswahlChanged);
            m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Subscribe(GeneratorStandortChanged);
        }

        /// <summary>
        /// The payload is ignored; any site change marks the design stale unless a project is
        /// loading.
        /// </summary>
        private void GeneratorStandortChanged(object p_Payload)
        {
            m_AuslegungNeuBerechnenNotwendig = !m_Loading;
        }

        private void AuslegungNeuBerechnenNotwendig(IProjekt p_Projekt)
        {
            // A loaded project forces a new search only when it brings no usable wiring. Example:
            // when not loading, a project whose combination returns a wiring list gives false, so
            // its stored design is kept; a null project gives true.
            m_AuslegungNeuBerechnenNotwendig = !m_Loading &&
                                               (p_Projekt == null || p_Projekt.Kombination == null ||
                                                p_Projekt.Kombination.getVerschaltungen(false) == null);
        }

        private void WechselrichterAuswahlChanged(IWechselrichterM p_Obj)
        {
            m_AuslegungNeuBerechnenNotwendig = !m_Loading;
        }

        private void OrtChanged(string p_Obj)
        {
            m_AuslegungNeuBerechnenNotwendig = !m_Loading;
        }

        private void LandChanged(string p_Obj)
        {
            m_AuslegungNeuBerechnenNotwendig = !m_Loading;
        }

        /// <summary>
        /// The tuple payload is not inspected, so any generator change counts, even one that leaves
        /// all values as they were.
        /// </summary>
        private void GeneratorChanged(Tuple<int, int, string, double, double> p_Obj)
        {
            m_AuslegungNeuBerechnenNotwendig = !m_Loading;
        }

        /// <summary>
        /// Returns null when nothing changed since the last run, so callers must keep their current
        /// result then. If the search finds nothing, a default layout is returned. Either result is
        /// handed to the results view and its yield computed by the caller. Both paths clear the
        /// flag, so later calls return null until the next change event.
        /// </summary>
        public DataList StarteAuslegung()
        {
            // Returns before touching the stored design or the management service, so the
            // previously saved result stays as it is.
            if (!m_AuslegungNeuBerechnenNotwendig)
            {
                return null;
            }
            // Parameters are built fresh on each run, so they reflect the current site limits,
            // inverters and roofs.
            var g_getKombinationen = GetUebergabeParameter_MehrereDaecher();
            // A null result selects the fallback branch below.
            var g_MehrereDaecher = Galnelio.Auslegung.MehrereDaecher.ModHochskallieren.getKombinationen(g_getKombinationen);
            // Clears the saved design in the management service before either result path, so the
            // old design does not survive a new run.
            m_VerwaltungsService.SpeicherAuslegung(null);
            if (g_MehrereDaecher != null)
            {
                var g_Standort = m_VerwaltungsService.LadeGeneratorStandort();
                var g_Land = m_VerwaltungsService.LadeLand();
                var g_Teilgeneratoren = m_VerwaltungsService.GetTeilgeneratoren();
                // The check runs only when the country value equals this fixed code and the site
                // has DenmarkKp100LOnly set.
                if (string.Equals(g_Land, "10131") && g_Standort.DenmarkKp100LOnly)
                {
                    // Sums Modul.DcNennleistungW times Modulanzahl over all roof sections and
                    // divides by 1000. Example: 20 modules at 400 W give 8000 / 1000 = 8.0, which
                    // is above 6.0, so the message is shown; 15 such modules give exactly 6.0, so
                    // no message is shown.
                    if (g_Teilgeneratoren.Select(g => g.Value).ToList().Sum(g => g.Modul.DcNennleistungW * g.Modulanzahl) / 1000d >
                        6.0)
                    {
                        ZeigeDenmarkMeldung();
                    }
                }

                // The caller (ErgebnisOberflaecheVm) hands the result to the results view,
                // computes its yield and announces completion on the UI thread.
                m_AuslegungNeuBerechnenNotwendig = false;
            }
            else
            {
                // On this path completion is published here with a null payload, together with the
                // warning text, before the fallback list is built.
                m_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Publish(null);
                m_EventAggregator.GetEvent<WarnungEvent>().Publish(Warnmeldung.Message);

                g_MehrereDaecher = new DataList();
                var g_Kombination = new Data();
                // The fallback uses only the first inverter, so an empty inverter list throws
                // here.
                var g_Wechselrichter = g_getKombinationen.m_Wechselrichter[0];
                // Builds one wiring per roof, each using that same inverter, so roof order follows
                // the sorted DachInfo list.
                foreach (var g_DachInfo in g_getKombinationen.m_ListeDachInfo)
                {
                    var g_Verschaltung = new Verschaltung();
                    g_Verschaltung.Wechselrichter = g_Wechselrichter;
                    g_Verschaltung.ArrAnschlussklemmen = new Galnelio.Auslegung.Anschlussklemme.DataList();
                    for (var g_i = 0; g_i < g_Wechselrichter.ListMPPTracker.Count; g_i++)
                    {
                        // Each MPP tracker index g_i gets one terminal entry at position g_i, with
                        // the fixed arguments 1 and 1 and the roof's ID, tilt, azimuth and module.
                        // Example: an inverter with two trackers yields entries 0 and 1 for every
                        // roof.
                        g_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                                             g_Wechselrichter.ListMPPTracker.Count, g_i, 1,
                                                             1,
                                                             g_i, g_DachInfo.DachID,
                                                             g_DachInfo.Neigung,
                                                             g_DachInfo.Ausrichtung,
                                                             g_DachInfo.IPVModul);
                    }
                    // Each wiring is added with count 1, so three roofs yield three wirings inside
                    // a single combination.
                    g_Kombination.addVerschaltung(g_Verschaltung, 1);
                }
                // The returned list holds exactly this one combination.
                g_MehrereDaecher.addKombination(g_Kombination);
                m_AuslegungNeuBerechnenNotwendig = false;
            }
            return g_MehrereDaecher;
        }

        /// <summary>
        /// Publishes the Denmark 6 kW message (WPF brush and dispatcher, kept out of
        /// StarteAuslegung so the design itself needs no WPF).
        /// </summary>
        private void ZeigeDenmarkMeldung()
        {
            // CheckAccess tells whether this call already runs on the UI thread. On the UI thread
            // the message is published directly; otherwise it is marshalled through the
            // dispatcher.
            if (Application.Current.Dispatcher.CheckAccess())
            {
                // Payload: the resource key, the resource manager used to resolve it, and the
                // error text colour for the brush.
                var g_Nachricht = new Tuple<string, System.Resources.ResourceManager, System.Windows.Media.Brush>(
                        "Meldung_Denmark6kWExceeded", Resources.ResourceManager,
                        new System.Windows.Media.SolidColorBrush(TextColors.Error));

                m_EventAggregator.GetEvent<ShowUebersichtNachricht>().Publish(g_Nachricht);
            }
            else
            {
                // Invoke is synchronous, so StarteAuslegung continues only after the UI thread has
                // published the message.
                Application.Current.Dispatcher.Invoke(new Action(() =>
                        {
                            var g_Nachricht = new Tuple<string, System.Resources.ResourceManager, System.Windows.Media.Brush>(
                                    "Meldung_Denmark6kWExceeded", Resources.ResourceManager,
                                    new System.Windows.Media.SolidColorBrush(TextColors.Error));

                            m_EventAggregator.GetEvent<ShowUebersichtNachricht>().Publish(g_Nachricht);
                        }));
            }
        }

        /// <summary>
        /// Writes p_Text to p_Name plus ".txt", relative to the current working directory.
        /// FileMode.Create overwrites an existing file of that name.
        /// </summary>
        private void SchreibeDebugDatei(string p_Text, string p_Name)
        {
            using (var g_Fs = new FileStream(p_Name + ".txt", FileMode.Create))
            {
                using (var g_Sw = new StreamWriter(g_Fs))
                {
                    g_Sw.Write(p_Text);
                    g_Sw.Flush();
                }
            }
        }

        /// <summary>
        /// Reads the inverter list from the management service on each call, so each parameter
        /// object gets the current selection.
        /// </summary>
        private List<IWechselrichter> GetWechselrichter()
        {
            return m_VerwaltungsService.GetAuslegungsWechselrichter();
        }

        /// <summary>
        /// Builds the input for the multi-roof scaling search. The site is loaded once here, so all
        /// limits in one parameter object come from the same site object.
        /// </summary>
        private UebergabeParameter_getKombinationen UebergabeParamKombination_MehrereDaecher()
        {
            var g_Standort = m_VerwaltungsService.LadeGeneratorStandort();
            var g_BGWorker = new BackgroundWorker {WorkerReportsProgress = true};
            // Temperature and power-ratio limits come from the site. The minimum temperature for
            // MPP and the one for open circuit both take ModultemperaturMin. Phase imbalance is
            // ignored exactly when PhasenschieflastBeachten is false.
            var g_UebergabeParameter = new UebergabeParameter_getKombinationen
                {
                    m_AbWievielStringsProASKModulverteilerNotwendig = null,
                    m_BeachteMaxAnzahlBeiHochskallieren = false,
                    m_Wechselrichter = GetWechselrichter(),
                    m_Einstrahlung_W_pro_qm = 1000.0,
                    m_InitialwerteVerwenden = true,
                    m_IstStrangWechsleichterBeachten = false,
                    m_ListeVonModulverteilern = null,
                    m_ListeVonVerbindern = null,
                    m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1,
                    m_ModulverteilerBevorzugen = true,
                    m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = true,
                    m_ZweiStufigeModulverteilerZulaessig = false,
                    m_AuslegungCancel = new AuslegungCancel(),
                    m_getFreischalter = null,
                    m_getModulverteiler = null,
                    m_getStrangkoppelleitungen = null,
                    m_getYStecker = null,
                    m_listeVonFreischaltern = null,
                    m_listeVonStrangkoppelleitung = null,
                    m_maxLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMax,
                    m_maxTemperatur_grad = g_Standort.ModultemperaturMax,
                    m_minLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMin,
                    m_minTemperatur_gradFuerMpp = g_Standort.ModultemperaturMin,
                    m_minTemperatur_gradFuerLeerlauf = g_Standort.ModultemperaturMin,
                    m_MaxAnzahlErgebnisse = 5000,
                    m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle = 1,
                    m_MaxAnzahlWechselrichterDesZweitenTypes = 5,
                    m_MaximaleSchwelleACSchieflast_kVA = g_Standort.PhasenschieflastGlobal,
                    m_MaximaleSchwelleFuerEinPhasigeEinspeisung = 13.86,
                    m_PhasenSchieflastACseitigignorieren = !g_Standort.PhasenschieflastBeachten,
                    m_SymmetrischeEinspeisungErforderlich = false,
                    m_VorFilterOption = VerschaltungsVorfilter.KeinFilter,
                    m_WechselrichterHerstellerNichtMischen = false,
                    m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = 20.0,
                    m_ListeDachInfo = GetDachinfoListe(),
                    m_VerschiebungsFaktor = g_Standort.CosPhi,
                    m_wieVieleLeistungsverhaeltinsseSchlechter = 10,
                };
            // Replaces the null set in the initializer: each inverter's article number maps to 1.
            // Dictionary.Add throws if two inverters share an article number.
            g_UebergabeParameter.m_AbWievielStringsProASKModulverteilerNotwendig = new Dictionary<string, int>();
            foreach (var g_Wechselrichter in g_UebergabeParameter.m_Wechselrichter)
            {
                g_UebergabeParameter.m_AbWievielStringsProASKModulverteilerNotwendig.Add(g_Wechselrichter.Artikelnummer, 1);
            }
            return g_UebergabeParameter;
        }

        /// <summary>
        /// Returns the parameter object from UebergabeParamKombination_MehrereDaecher unchanged.
        /// </summary>
        private UebergabeParameter_getKombinationen GetUebergabeParameter_MehrereDaecher()
        {
            var g_UebergabeParameter = UebergabeParamKombination_MehrereDaecher();
            
            return g_UebergabeParameter;
        }

        /// <summary>
        /// Same site limits and roof list as the combination parameters, but for a wiring search,
        /// with fresh debug string builders and both debug outputs requested.
        /// </summary>
        private UebergabeParameter_getVerschaltungen UebergabeParamVerschaltungen_MehrereDaecher()
        {
            var g_Standort = m_VerwaltungsService.LadeGeneratorStandort();
            var g_BGWorker = new BackgroundWorker();
            var g_UebergabeParameter = new UebergabeParameter_getVerschaltungen
            {
                m_AbWievielStringsProASKModulverteilerNotwendig = null,
                m_AuselgungsVariante = null,
                m_DCFreischaterVerwenden = false,
                m_DebugstringTechnischMoeglicheVerschaltungen = new StringBuilder(),
                m_DebugstringVerschaltungenMitZubehoer = new StringBuilder(),
                m_Einstrahlung_W_pro_qm = 1000.0,
                m_InitialwerteVerwenden = true,
                m_IstStrangWechsleichterBeachten = false,
                m_ListeDachInfo = GetDachinfoListe(),
                m_ListeVonModulverteilern = null,
                m_ListeVonVerbindern = null,
                m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1,
                m_ModulverteilerBevorzugen = true,
                m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = true,
                m_VerschiebungsFaktor = g_Standort.CosPhi,
                m_Wechselrichter = GetWechselrichter(),
                m_ZweiStufigeModulverteilerZulaessig = false,
                m_ZweiteChanceZumFindenVonPereferieGeraete = false,
                m_AuslegungCancel = new AuslegungCancel(),
                m_getFreischalter = null,
                m_getModulverteiler = null,
                m_getStrangkoppelleitungen = null,
                m_getYStecker = null,
                m_listeVonFreischaltern = null,
                m_listeVonStrangkoppelleitung = null,
                m_maxLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMax,
                m_maxTemperatur_grad = g_Standort.ModultemperaturMax,
                m_minLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMin,
                m_minTemperatur_gradFuerMpp = g_Standort.ModultemperaturMin,
                m_minTemperatur_gradFuerLeerlauf = g_Standort.ModultemperaturMin,
                m_schreibeDebugstringTechnischMoeglicheVerschaltungan = true,
                m_schreibeDebugstringVerschaltungenMitZubehoer = true
            };
            return g_UebergabeParameter;
        }

        /// <summary>
        /// Creates one DachInfo per roof section, carrying the module chosen for that roof. The
        /// list is sorted by roof ID so that roof order does not depend on dictionary enumeration
        /// order.
        /// </summary>
        private List<DachInfo> GetDachinfoListe()
        {
            List<DachInfo> g_ListeDachInfo = new List<DachInfo>();
            foreach (KeyValuePair<int, ITeilgenerator> g_Teilgeneratoren in m_VerwaltungsService.GetTeilgeneratoren())
            {
                var g_PVModul = m_VerwaltungsService.GetAuslegungsPvModul(g_Teilgeneratoren.Key);
                var g_DachInfo = new DachInfo
                    {
                        AnzahlModule = g_Teilgeneratoren.Value.Modulanzahl,
                        Ausrichtung = g_Teilgeneratoren.Value.Ausrichtung,
                        DachID = g_Teilgeneratoren.Key,
                        IPVModul = g_PVModul,
                        Neigung = g_Teilgeneratoren.Value.Neigung
                    };
                g_ListeDachInfo.Add(g_DachInfo);
            }
            g_ListeDachInfo.Sort(Comparison);
            return g_ListeDachInfo;
        }

        /// <summary>
        /// Orders roofs by ascending DachID. Example: IDs 3 and 1 return 1, so roof 1 sorts first;
        /// equal IDs return 0.
        /// </summary>
        private int Comparison(DachInfo p_DachInfo, DachInfo p_Info)
        {
            if (p_DachInfo.DachID == p_Info.DachID)
                return 0;
            if (p_DachInfo.DachID > p_Info.DachID)
                return 1;
            return -1;
        }

        /// <summary>
        /// Built from the current site and inverter list, with fresh debug string builders on each
        /// call.
        /// </summary>
        private UebergabeParameter_getVerschaltungen GetUebergabeParameter(int p_Anzahl, double p_Ausrichtung, double p_Neigung, IPVModul p_PvModul)
        {
            var g_Standort = m_VerwaltungsService.LadeGeneratorStandort();
            var g_UebergabeParameter = new UebergabeParameter_getVerschaltungen
                {
                    m_AbWievielStringsProASKModulverteilerNotwendig = null,
                    m_AuselgungsVariante = null,
                    m_DCFreischaterVerwenden = false,
                    m_DebugstringTechnischMoeglicheVerschaltungen = new StringBuilder(),
                    m_DebugstringVerschaltungenMitZubehoer = new StringBuilder(),
                    m_Einstrahlung_W_pro_qm = 1000.0,
                    m_InitialwerteVerwenden = true,
                    m_IstStrangWechsleichterBeachten = false,
                    m_ListeVonModulverteilern = null,
                    m_ListeVonVerbindern = null,
                    m_MaxAnzahlKnotenpunkteStrangkoppelleitung = -1,
                    m_ModulverteilerBevorzugen = true,
                    m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = true,
                    m_VerschiebungsFaktor = g_Standort.CosPhi,
                    m_Wechselrichter = GetWechselrichter(),
                    m_ZweiStufigeModulverteilerZulaessig = false,
                    m_ZweiteChanceZumFindenVonPereferieGeraete = false,
                    m_AuslegungCancel = new AuslegungCancel(),
                    m_getFreischalter = null,
                    m_getModulverteiler = null,
                    m_getStrangkoppelleitungen = null,
                    m_getYStecker = null,
                    m_listeVonFreischaltern = null,
                    m_listeVonStrangkoppelleitung = null,
                    m_maxLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMax,
                    m_maxTemperatur_grad = g_Standort.ModultemperaturMax,
                    m_minLeistungsverhaeltinss_prozent = g_Standort.LeistungsverhaeltnisMin,
                    m_minTemperatur_gradFuerMpp = g_Standort.ModultemperaturMin,
                    m_minTemperatur_gradFuerLeerlauf = g_Standort.ModultemperaturMin,
                    m_schreibeDebugstringTechnischMoeglicheVerschaltungan = true,
                    m_schreibeDebugstringVerschaltungenMitZubehoer = true,
                };
            return g_UebergabeParameter;
        }

        /// <summary>
        /// Rebuilds one wiring from the edited MPPT rows and runs the accessory calculation on it.
        /// Returns a new model that holds both the old and the new wiring, the power ratio, the
        /// yield when that succeeds, and per-tracker rows read back from the result.
        /// </summary>
        public IVerschaltungM VerschalteNach(IVerschaltungM p_VerschaltungM)
        {
            var g_Verschaltung = new Verschaltung { ArrAnschlussklemmen = new Galnelio.Auslegung.Anschlussklemme.DataList() };
            for (var g_Number = 0; g_Number < p_VerschaltungM.MpptListe.Count; g_Number++)
            {
                // Each row's Modulfeld is a roof ID, used to fetch that roof's tilt, azimuth and
                // module.
                var g_Teilgenerator = m_VerwaltungsService.LadeTeilgenerator(p_VerschaltungM.MpptListe[g_Number].Modulfeld);
                var g_PvModul = m_VerwaltungsService.GetAuslegungsPvModul(p_VerschaltungM.MpptListe[g_Number].Modulfeld);
                g_Verschaltung.Wechselrichter = p_VerschaltungM.Verschaltung.Wechselrichter;
                // Row g_Number goes to terminal position g_Number, sized by the inverter's
                // terminal count. Example: three rows fill positions 0, 1 and 2.
                g_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(p_VerschaltungM.Verschaltung.Wechselrichter.getAnzahlAnschlussklemmen(), g_Number,
                                                                      p_VerschaltungM.MpptListe[g_Number].ModuleAnzahl,
                                                                      p_VerschaltungM.MpptListe[g_Number].Strang, g_Number,
                                                                      p_VerschaltungM.MpptListe[g_Number].Modulfeld,
                                                                      g_Teilgenerator.Neigung, g_Teilgenerator.Ausrichtung,
                                                                      g_PvModul);
            }
            // Limit map for the single inverter in use: its article number maps to 1.
            var g_WRs = new Dictionary<string, int>();
            g_WRs.Add(p_VerschaltungM.Verschaltung.Wechselrichter.Artikelnummer, 1);

            var g_Verschaltungen =
                VerschaltungNeuBerechnen.getVerschaltungenMitZubehoer(g_Verschaltung, null, null, null, null, -1, true, 0.0, 0.0, true, g_WRs, null,
                                                                      GetUebergabeParameter(0, 0.0, 0.0, null), null);

            var g_Neu = m_UnityContainer.Resolve<IVerschaltungM>();
            // Keeps the wiring being replaced, so SetVerschaltungInKombination can later find and
            // swap it.
            g_Neu.VerschaltungAlt = p_VerschaltungM.Verschaltung;
            var g_CosPhi = m_VerwaltungsService.LadeGeneratorStandort().CosPhi;
            g_Neu.Anzahl = p_VerschaltungM.Anzahl;
            g_Neu.Verschaltung = g_Verschaltungen;
            // The power ratio uses the site's CosPhi, the same value the search parameters use.
            g_Neu.Leistungsverhaeltnis = g_Verschaltungen.getLeistungsverhaeltnis_prozent(true, true, g_CosPhi);
            g_Neu.MpptListe = new System.Collections.ObjectModel.ObservableCollection<IMpptEingabeM>();
            // Yield is computed for a copy of the combination with the new wiring in the old one's
            // place. A failed calculation leaves Jahresertrag and PerformanceRation unset.
            var g_Kombination = GetKombination().getKombination(0).Copy();
            g_Kombination.setVerschaltung(GetKombination().getKombination(0).getVerschaltungen(false).IndexOf(p_VerschaltungM.Verschaltung), g_Verschaltungen);
            var g_AntwortObjekt = m_ErgebnisOberflaecheService.CalcErtrag(g_Kombination);
            if (g_AntwortObjekt.Erfolgreich)
            {
                // The entries carry the index of their wiring in the combination.
                var g_Index = GetKombination().getKombination(0).getVerschaltungen(false).IndexOf(p_VerschaltungM.Verschaltung);
                // First throws if no entry carries that index.
                g_Neu.Jahresertrag = g_AntwortObjekt.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == g_Index).Ertrag;
                g_Neu.PerformanceRation = g_AntwortObjekt.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == g_Index).PerformanceRatio;
            }
            // One MPPT row per tracker of the computed wiring's inverter. The rows are read back
            // from the calculation result, so they show what it produced rather than the input
            // rows.
            for (var g_Index = 0; g_Index < g_Verschaltungen.Wechselrichter.AnzahlMppTracker; g_Index++)
            {
                var g_NeuMppt = m_UnityContainer.Resolve<IMpptEingabeM>();
                g_NeuMppt.ModuleAnzahl = g_Verschaltungen.getAnzahlModuleProStrangAnMPPT(g_Index);
                g_NeuMppt.Strang = g_Verschaltungen.getAnzahlStraengeAnMPPT(g_Index);
                g_NeuMppt.Modulfeld = g_Verschaltungen.getDachVonMPPT(g_Index);
                g_Neu.MpptListe.Add(g_NeuMppt);
            }
            return g_Neu;
        }

        /// <summary>
        /// While loading is true, change events clear the recompute flag instead of setting it.
        /// </summary>
        public void SetLoading(bool p_Loading)
        {
            m_Loading = p_Loading;
        }

        public DataList GetKombination()
        {
            return m_ListeKombinationen;
        }

        /// <summary>
        /// Stores the reference as is, so SetVerschaltungInKombination later edits this same list
        /// object.
        /// </summary>
        public void SetKombination(DataList p_Kombination)
        {
            m_ListeKombinationen = p_Kombination;
        }

        /// <summary>
        /// Swaps the old wiring of p_VerschaltungM for its new one in the first combination, then
        /// republishes the module count of each internal wiring.
        /// </summary>
        public void SetVerschaltungInKombination(IVerschaltungM p_VerschaltungM)
        {
            var g_Index = GetKombination().getKombination(0).getVerschaltungen(false).IndexOf(p_VerschaltungM.VerschaltungAlt);
            // Nothing is changed or published when the old wiring is not found.
            if (g_Index == -1)
            {
                return;
            }
            // Every entry equal to the old wiring is replaced: after gruppieren() the entries folded
            // into this row need not be adjacent (A, B, A gives counts 2, 1, 0).
            var g_Verschaltungen = GetKombination().getKombination(0).getVerschaltungen(false);
            // The scan starts at the first match found by IndexOf and checks each later entry with
            // Equals.
            for (var g_Z = g_Index; g_Z < g_Verschaltungen.Count; g_Z++)
            {
                if (g_Verschaltungen[g_Z].Equals(p_VerschaltungM.VerschaltungAlt))
                {
                    GetKombination().getKombination(0).setVerschaltung(g_Z, p_VerschaltungM.Verschaltung);
                }
            }

            // Counts are requested for 1, 2, 3 and onward until one returns 0, and each non-zero
            // count is published as (number, modules). Example: counts 12, 8, 0 publish (1, 12)
            // and (2, 8), then stop.
            var g_AnzahlErlaeuterungsSatz = 1;
            while (true)
            {
                var g_AnzahModule = GetKombination().getKombination(0).getAnzahlPVModuleAnInternerVerschaltung(g_AnzahlErlaeuterungsSatz);
                if (g_AnzahModule == 0)
                {
                    break;
                }
                m_EventAggregator.GetEvent<ModulanzahlChanged>().Publish(new Tuple<int, int>(g_AnzahlErlaeuterungsSatz++, g_AnzahModule));
            }
        }
    }
}
