using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Resources;
using System.Windows;
using System.Windows.Media;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts;
using omron.contracts.antwort;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.mitteilung.localization;

namespace omron.mitteilung.viewmodels {
    /// <summary>
    /// ViewModel der Meldungsansicht
    /// </summary>
    class UebersichtVm : NotificationObject, IUebersichtVm {
        #region Properties müssen immer oben im Code stehen
        private readonly IUnityContainer m_UnityContainer;

        private readonly IStandortService m_StandortService;

        // EventAggregator für die EventsSystem (wird von mehreren Funktionen/ Klassen benötigt)
        private readonly IEventAggregator m_EventAggregator;

        private IGeneratorUebersichtVm m_TG1;

        private IGeneratorUebersichtVm m_TG2;

        private IGeneratorUebersichtVm m_TG3;

        private IKategorieVm m_Land;

        private IStandortVm m_Ort;
        
        private string m_WarningKey = String.Empty;

        private Boolean m_ProgressVisible;

        private Brush m_WarningForeground;

        private Boolean m_NachrichtVisible;

        private String m_NachrichtKey;

        private ResourceManager m_NachrichtResourceManager;

        private Brush m_NachrichtForeground;

        private Boolean m_MeldungVisible;

        private String m_MeldungKey;

        private ResourceManager m_MeldungResourceManager;

        private Brush m_MeldungForeground;        

        private Boolean m_StoppschildVisibility;

        #endregion

        /// <summary>
        /// Setzen der Anzahl eines Modules des angegebenen Tiegels
        /// </summary>
        /// <param name="p_TgNummer">TG 1, 2, 3</param>
        /// <param name="p_Anzahl">Anzahl der Module</param>
        public void setAnzahl(int p_TgNummer, int p_Anzahl) {
            // Generator numbers other than 1 to 3, and slots with no view model yet, are ignored.
            // Like OnModulanzahlChanged, a change notification is raised afterwards, so the
            // TG*Visible bindings are refreshed.
            switch (p_TgNummer) {
                case 1:
                    if (m_TG1 != null) {
                        m_TG1.setAnzahl(p_Anzahl);
                    }
                    break;

                case 2:
                    if (m_TG2 != null) {
                        m_TG2.setAnzahl(p_Anzahl);
                    }
                    break;

                case 3:
                    if (m_TG3 != null) {
                        m_TG3.setAnzahl(p_Anzahl);
                    }
                    break;
            }
            RaisePropertyChanged(String.Empty);
        }

        #region Public Properties
        /// <summary>
        /// Das ViewModel des Generators 1 für das anzeigen der Generatordaten
        /// </summary>
        public IGeneratorUebersichtVm TG1 {
            get {
                return m_TG1;
            }
            private set {
                m_TG1 = value;
                RaisePropertyChanged(() => TG1);
            }
        }

        /// <summary>
        /// Die Sichtbarkeit der TG1-Daten bestimmen
        /// </summary>
        public Visibility TG1Visible {
            // Visible only when a generator exists and its module count text parses to a non-zero
            // number. The text must be a valid integer; anything Int32.Parse rejects throws here
            // while the binding is being evaluated.
            get {
                // Die Anzahl der benötigten Module darf nicht "0" sein
                if (TG1 != null && !String.IsNullOrEmpty(TG1.AnzahlModule) && Int32.Parse(TG1.AnzahlModule) != 0) {
                    return Visibility.Visible;
                }
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Das ViewModel des Generators 2 für das anzeigen der Generatordaten
        /// </summary>
        public IGeneratorUebersichtVm TG2 {
            get {
                return m_TG2;
            }
            private set {
                m_TG2 = value;
                RaisePropertyChanged(() => TG2);
            }
        }

        /// <summary>
        /// Die Sichtbarkeit der TG2-Daten bestimmen
        /// </summary>
        public Visibility TG2Visible {
            get {
                // Die Anzahl der benötigten Module darf nicht "0" sein
                if (TG2 != null && !String.IsNullOrEmpty(TG2.AnzahlModule) && Int32.Parse(TG2.AnzahlModule) != 0) {
                    return Visibility.Visible;
                }
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Das ViewModel des Generators 3 für das anzeigen der Generatordaten
        /// </summary>
        public IGeneratorUebersichtVm TG3 {
            get {
                return m_TG3;
            }
            private set {
                m_TG3 = value;
                RaisePropertyChanged(() => TG3);
            }
        }


        /// <summary>
        /// Die Sichtbarkeit der TG3-Daten bestimmen
        /// </summary>
        public Visibility TG3Visible {
            get {
                // Die Anzahl der benötigten Module darf nicht "0" sein
                if (TG3 != null && !String.IsNullOrEmpty(TG3.AnzahlModule) && Int32.Parse(TG3.AnzahlModule) != 0) {
                    return Visibility.Visible;
                }
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Das ViewModel für das anzeigen der Kategoriedaten
        /// </summary>
        public IKategorieVm Land {
            get {
                return m_Land;
            }
            private set {
                m_Land = value;
                RaisePropertyChanged(() => Land);
            }
        }

        /// <summary>
        /// Das ViewModel für das anzeigen der Standortdaten
        /// </summary>
        public IStandortVm Ort {
            get {
                return m_Ort;
            }
            private set {
                m_Ort = value;
                RaisePropertyChanged(() => Ort);
            }
        }

        /// <summary>
        /// Liefert die Bezeichnung der Warnung (wird durch den Adapter benötigt)
        /// </summary>
        public String Warning {
            get {
                if (!String.IsNullOrEmpty(m_WarningKey)) {
                    // The resource name is built from the enum name, e.g.
                    // Warnmeldung.WartungRegler looks up "Warnung_WartungRegler". Renaming an enum
                    // member therefore needs a matching resource entry, or GetString returns null.
                    return Resources.ResourceManager.GetString(String.Format("Warnung_{0}", m_WarningKey));
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Liefert die Sichtbarkeit der Warnmeldung
        /// </summary>
        public Visibility WarningVisible {
            get {
                if (!String.IsNullOrEmpty(m_WarningKey)) {
                    return Visibility.Visible;
                }
                return Visibility.Collapsed;
            }
        }
        
        /// <summary>
        /// Liefert die Sichbartkeit des ProgressBar
        /// </summary>
        public Visibility ProgressVisible {
            get {
                if (!m_ProgressVisible) {
                    return Visibility.Collapsed;
                }
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Liefert die Vordergrundfarbe der Warnung
        /// </summary>
        public Brush WarningForeground {
            get {
                return m_WarningForeground;
            }
            private set {
                m_WarningForeground = value;
                RaisePropertyChanged(() => WarningForeground);
            }
        }

        /// <summary>
        /// Liefert die Sichtbarkeit für die Nachricht
        /// </summary>
        public Visibility NachrichtVisible {
            get {
                if (!m_NachrichtVisible) {
                    return Visibility.Collapsed;
                }
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Liefert die Vordergrundfarbe der Nachricht
        /// </summary>
        public Brush NachrichtForeground {
            get {
                return m_NachrichtForeground;
            }
            private set {
                m_NachrichtForeground = value;
                RaisePropertyChanged(() => NachrichtForeground);
            }
        }

        /// <summary>
        /// Liefert die Anzuzeigende Nachricht
        /// </summary>
        public String Nachricht {
            get {
                if (m_NachrichtResourceManager != null && !String.IsNullOrEmpty(m_NachrichtKey)) {
                    return m_NachrichtResourceManager.GetString(m_NachrichtKey);
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Liefert die Sichtbarkeit für die Meldung
        /// </summary>
        public Visibility MeldungVisible {
            get {
                if (!m_MeldungVisible) {
                    return Visibility.Collapsed;
                }
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Liefert die Vordergrundfarbe der Meldung
        /// </summary>
        public Brush MeldungForeground {
            get {
                return m_MeldungForeground;
            }
            private set {
                m_MeldungForeground = value;
                RaisePropertyChanged(() => MeldungForeground);
            }
        }

        /// <summary>
        /// Liefert die Anzuzeigende Meldung
        /// </summary>
        public String Meldung {
            get {
                if (m_MeldungResourceManager != null && !String.IsNullOrEmpty(m_MeldungKey)) {
                    return m_MeldungResourceManager.GetString(m_MeldungKey);
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Für den Stoppschild
        /// </summary>
        public Visibility StoppschildVisibility {
            get {
                if (!m_StoppschildVisibility) {
                    return Visibility.Collapsed;
                }
                return Visibility.Visible;
            }
        }
        #endregion

        #region Konstruktor

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="p_UnityContainer">Der Container</param>
        /// <param name="p_EventAggregator">Event System</param>
        /// <param name="p_StandortService">Managed das aktuell anzuzeigende Standort</param>
        public UebersichtVm(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator, IStandortService p_StandortService) {
            m_UnityContainer = p_UnityContainer;
            m_EventAggregator = p_EventAggregator;
            // Eine Instanz des StandortService übergeben
            m_StandortService = p_StandortService;

            // Init Event Aggregator
            m_EventAggregator.GetEvent<GeneratorChangedEvent>().Subscribe(GeneratorChanged);
            m_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Subscribe(LandChanged);
            m_EventAggregator.GetEvent<OrtAuswahlChangedEvent>().Subscribe(OrtChanged);
            m_EventAggregator.GetEvent<WarnungEvent>().Subscribe(OnShowWarnung);
            m_EventAggregator.GetEvent<ClearWarnungEvent>().Subscribe(OnClearWarnung);
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
            m_EventAggregator.GetEvent<ToggleProgressVisibilityEvent>().Subscribe(OnToggleProgressVisibility);
            m_EventAggregator.GetEvent<ModulanzahlChanged>().Subscribe(OnModulanzahlChanged);
            m_EventAggregator.GetEvent<ShowUebersichtNachricht>().Subscribe(OnShowUebersichtNachricht);
            m_EventAggregator.GetEvent<ClearUebersichtNachricht>().Subscribe(OnClearUebersichtNachricht);
            m_EventAggregator.GetEvent<ShowUebersichtMeldung>().Subscribe(OnShowUebersichtMeldung);
            m_EventAggregator.GetEvent<ClearUebersichtMeldung>().Subscribe(OnClearUebersichtMeldung);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Ein anderer Generator wurde angewählt
        /// </summary>
        /// <param name="p_Daten">Generator</param>
        private void GeneratorChanged(Tuple<int, int, String, double, double> p_Daten) {
            // Neues Generator-VM erstellen
            IGeneratorUebersichtVm generator = m_UnityContainer.Resolve<IGeneratorUebersichtVm>();
            // Den Generator re/initialisieren
            generator.initModel(p_Daten);

            // Property des Generators ermitteln
            System.Reflection.PropertyInfo generatorProperty = this.GetType().GetProperties().FirstOrDefault(p => p.Name.Equals(String.Format("TG{0}", p_Daten.Item1)));
            // The "TG" and "TG{0}Visible" names are looked up by reflection, so renaming TG1–TG3
            // or their visibility properties silently breaks generator assignment. Only Item1
            // values 1, 2 and 3 match a property; any other number finds nothing and the new view
            // model is dropped.
            System.Reflection.PropertyInfo generatorVisibilityProperty = this.GetType().GetProperties().FirstOrDefault(p => p.Name.Equals(String.Format("TG{0}Visible", p_Daten.Item1)));

            // Den Generator setzen und die Sichtbarkeit aktualisieren
            if (generatorProperty != null) {
                // The private setter is reachable through reflection here, and it already raises
                // PropertyChanged for the TG property itself.
                generatorProperty.SetValue(this, generator, null);
                // Visibility is raised only when the generator property was found. A matching
                // "TG{n}" with no "TG{n}Visible" would make this line throw, so both names must
                // exist together.
                RaisePropertyChanged(generatorVisibilityProperty.Name);
            }

            // Clear the message area
            this.OnClearUebersichtMeldung(null);
        }

        /// <summary>
        /// Wird ausgeführt wenn ein anderes Land gestartet wurde
        /// </summary>
        /// <param name="p_LandId">Die ID des Landes</param>
        private void LandChanged(String p_LandId) {
            var result = m_StandortService.GetLaender();
            // Any failure, null list or empty list leaves the current Land unchanged, with no
            // error raised.
            if (!result.Erfolgreich || result.Daten == null || result.Daten.Count == 0) {
                return;
            }

            // Das Land finden
            var land = result.Daten.SingleOrDefault(l => l.Id.Equals(p_LandId));
            if (land == null) {
                return;
            }

            // Das Kategorieviewmodel erstellen
            var r = m_StandortService.GetKategorieVm(land);
            if (!r.Erfolgreich || r.Daten == null) {
                return;
            }

            // Das ViewModel setzen
            this.Land = r.Daten;
        }

        /// <summary>
        /// Wird ausgeführt wenn ein anderer Ort gestartet wurde
        /// </summary>
        /// <param name="p_OrtId">Die Id des OrtVM</param>
        private void OrtChanged(String p_OrtId) {
            // Das Standortmodel basierend auf der Id holen
            var standort = m_StandortService.GetStandortById(p_OrtId);
            // Each of the three service steps can fail. A failure at any step keeps the previously
            // shown Ort.
            if (!standort.Erfolgreich || standort.Daten == null) {
                return;
            }

            // Die Rohdaten für den Standort holen
            var rohdaten = m_StandortService.GetRohdaten(standort.Daten.RohdatenId);
            if (!rohdaten.Erfolgreich || rohdaten.Daten == null) {
                return;
            }

            // Das ViewModel erstellen
            var viewModel = m_StandortService.GetStandortVm(standort.Daten, rohdaten.Daten);
            if (!viewModel.Erfolgreich || viewModel.Daten == null) {
                return;
            }

            // Das ViewModel entsprechend setzen
            this.Ort = viewModel.Daten;
        }

        /// <summary>
        /// Applikation ist in den Wartungsmodus gewechselt
        /// Ausgabe der korrespondierenden Warnung
        /// </summary>
        /// <param name="p_Warnmeldung">Die Warnmeldung die angezeigt werden soll</param>
        private void OnShowWarnung(Warnmeldung p_Warnmeldung) {
            // Key für die Warnung setzen
            m_WarningKey = p_Warnmeldung.ToString();

            // WartungRegler is shown in green and hides the stop sign. GeneratoranwahlGesperrt is
            // red and shows it. Any other warning is red but leaves the stop sign as it was.
            switch (p_Warnmeldung) {
                case Warnmeldung.WartungRegler:
                    WarningForeground = Brushes.Green;
                    toggleStoppschild(false);
                    break;

                case Warnmeldung.GeneratoranwahlGesperrt:
                    WarningForeground = Brushes.Red;
                    toggleStoppschild(true);
                    break;
                default:
                    WarningForeground = Brushes.Red;
                    break;
            }
            
            // Warning and WarningVisible are computed from m_WarningKey and have no setters, so
            // they must be raised by hand after the key changes.
            RaisePropertyChanged(() => Warning);
            RaisePropertyChanged(() => WarningVisible);
        }

        /// <summary>
        /// Löschen der Warnmeldung wenn Applikation im Betriebsmodus angekommen ist
        /// </summary>
        /// <param name="p_Payload">Mitgelieferter Parameter (siehe DelegateCommand)</param>
        private void OnClearWarnung(object p_Payload) {
            m_WarningKey = String.Empty;
            // Transparent rather than null keeps a brush bound while no warning is shown.
            WarningForeground = Brushes.Transparent;
            toggleStoppschild(false);
            RaisePropertyChanged(() => Warning);
            RaisePropertyChanged(() => WarningVisible);
        }

        /// <summary>
        /// Die neue zu verwendende Sprache wurde ausgewählt
        /// </summary>
        /// <param name="p_CultureInfo">Die Sprache in der Form: de-DE; en-US usw.</param>
        private void OnSpracheChanged(CultureInfo p_CultureInfo) {
            // Die neue zu verwendende Culture in den ResourceManager setzen
            Resources.Culture = p_CultureInfo;

            // Die Labels die statische (nicht in Tabellen vorhanden) Texte enthalten, updaten
            RaisePropertyChanged(() => Warning);
            // These three texts are computed on each read, so raising them is enough to show them
            // in the new language.
            RaisePropertyChanged(() => Meldung);
            RaisePropertyChanged(() => Nachricht);
        }

        /// <summary>
        /// Die Progressbar anzeigen
        /// </summary>
        private void OnToggleProgressVisibility(Boolean p_Visibility) {
            // Die Sichtbarkeit setzen
            m_ProgressVisible = p_Visibility;
            // Die Sichtbarkeit aktualisieren
            RaisePropertyChanged(() => ProgressVisible);
        }

        /// <summary>
        /// Modulanzahl angepasst  -> 
        /// </summary>
        /// <param name="p_Daten">TgNummer, Anzahl</param>
        private void OnModulanzahlChanged(Tuple<int, int> p_Daten) {
            // Same dispatch as setAnzahl: a generator number outside 1 to 3, or a slot that has
            // not been assigned yet, is ignored without error.
            switch (p_Daten.Item1) {
                case 1:
                    if (m_TG1 != null) {
                        m_TG1.setAnzahl(p_Daten.Item2);
                    }
                    break;

                case 2:
                    if (m_TG2 != null) {
                        m_TG2.setAnzahl(p_Daten.Item2);
                    }
                    break;

                case 3:
                    if (m_TG3 != null) {
                        m_TG3.setAnzahl(p_Daten.Item2);
                    }
                    break;
            }
            // An empty property name tells WPF bindings that every property changed. This
            // refreshes TG1Visible to TG3Visible, which depend on the module count inside the
            // generator view models and have no setter of their own.
            RaisePropertyChanged(String.Empty);
        }

        /// <summary>
        /// Zeige Meldung in Übersicht
        /// </summary>
        private void OnShowUebersichtNachricht(Tuple<String, ResourceManager, Brush> p_Daten) {
            // The key and the ResourceManager are kept instead of the finished text, so the
            // message can be looked up again when the language changes. Item2 may be null, in
            // which case Nachricht reads as empty while it is still visible.
            m_NachrichtKey = p_Daten.Item1;
            m_NachrichtResourceManager = p_Daten.Item2;
            // Visibility is raised separately because NachrichtVisible has no setter.
            m_NachrichtVisible = true;
            NachrichtForeground = p_Daten.Item3;
            RaisePropertyChanged(() => NachrichtVisible);
            RaisePropertyChanged(() => Nachricht);
        }

        /// <summary>
        /// löschen Meldung in Übersicht
        /// </summary>
        private void OnClearUebersichtNachricht(object p_Payload) {
            m_NachrichtKey = String.Empty;
            // The manager is released on clear, so a later language change cannot bring an old
            // message back.
            m_NachrichtResourceManager = null;
            m_NachrichtVisible = false;
            RaisePropertyChanged(() => NachrichtVisible);
            RaisePropertyChanged(() => Nachricht);
        }

        /// <summary>
        /// Zeige Meldung in Übersicht
        /// </summary>
        private void OnShowUebersichtMeldung(Tuple<String, ResourceManager, Brush> p_Daten) {
            // Same contract as Nachricht: the key is resolved on each read through the supplied
            // ResourceManager.
            m_MeldungKey = p_Daten.Item1;
            m_MeldungResourceManager = p_Daten.Item2;
            m_MeldungVisible = true;
            MeldungForeground = p_Daten.Item3;
            RaisePropertyChanged(() => MeldungVisible);
            RaisePropertyChanged(() => Meldung);
        }

        /// <summary>
        /// löschen Meldung in Übersicht
        /// </summary>
        private void OnClearUebersichtMeldung(object p_Payload) {
            // This also runs with a null payload from GeneratorChanged, so the parameter must stay
            // unused.
            m_MeldungKey = String.Empty;
            m_MeldungResourceManager = null;
            m_MeldungVisible = false;
            RaisePropertyChanged(() => MeldungVisible);
            RaisePropertyChanged(() => Meldung);
        }

        /// <summary>
        /// This is the only place that changes the stop sign. It raises the change itself, so
        /// callers do not need to.
        /// </summary>
        private void toggleStoppschild(Boolean p_Visible) {
            m_StoppschildVisibility = p_Visible;
            RaisePropertyChanged(() => StoppschildVisibility);
        }
        #endregion
    }
}
