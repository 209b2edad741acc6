/*
 * Backs the editing view of one sub-generator. A sorted maker list drives a sorted module list,
 * and the module list's current item sets the module, its ArtNr and the cell-type warning on the
 * IGeneratorM model taken from IGeneratorService. ModulAnzahl, Neigung, Ausrichtung and
 * Nennleistung are string properties that parse into that model or are computed from module data
 * looked up by ModulTyp. The model is written to IVerwaltungsService when the view is deselected
 * or a save event arrives. It is read back by its Nummer when the view is selected or a project is
 * loaded, and a database reload rebuilds both lists while keeping the selection. Most changes end
 * in OnGeneratorChanged, which publishes a summary tuple for other views.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Data;
using System.Windows.Media;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.generator.events;
using omron.generator.localization;
using omron.styles;
using Galnelio.Typ;

namespace omron.generator.viewmodels
{
    /// <summary>
    /// Holds one IGeneratorM and keeps it in step with the two collection views; the current items
    /// of those views, not separate fields, carry the selected maker and module.
    /// </summary>
    internal class GeneratorVm : NotificationObject, IGeneratorVm
    {
        /// <summary>
        /// Upper bound on the module count, used for the Nennleistung cap and MaxNennleistung as
        /// DcNennleistungW * 9999 / 1000 kW.
        /// </summary>
        private const Int32 C_MAXANZMODULE = 9999;

        private readonly IEventAggregator m_EventAggregator;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IHilfeFensterService m_HilfeFensterService;
        private readonly IGeneratorService m_GeneratorService;

        private ICollectionView m_HerstellerListe;
        private ICollectionView m_ModulListe;
        private ICollectionView m_ModulbilderListe;
        private IGeneratorM m_Model;
        private DelegateCommand<String> m_GotFocusCommand;
        private DelegateCommand m_LostFocusCommand;
        private Boolean m_Selected;

        [SuppressMessage("Microsoft.Usage", "CA2214: DoNotCallOverridableMethodsInConstructors")]
        public GeneratorVm(IGeneratorService p_GeneratorService, IEventAggregator p_EventAggregator, IVerwaltungsService p_VerwaltungsService, IHilfeFensterService p_HilfeFensterService)
        {
            m_EventAggregator = p_EventAggregator;
            m_VerwaltungsService = p_VerwaltungsService;
            m_HilfeFensterService = p_HilfeFensterService;
            m_GeneratorService = p_GeneratorService;


            // Subscribed before the lists are built, so the handlers can be called at any time
            // after construction and read whatever m_Model and the lists then hold.
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
            m_EventAggregator.GetEvent<SpeichereGeneratorEvent>().Subscribe(SpeichereTeilgenerator);
            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(ProjektGeladen);
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Subscribe(ProjektSpeichern);
            m_EventAggregator.GetEvent<DatenbankNeugeladenEvent>().Subscribe(DatenbankenNeugeladen);

            // LadeModel has to come first: building the maker list refreshes it with its handler
            // attached, which writes ModulHersteller into m_Model, loads the module list, sets
            // m_Model.Modul and calls OnGeneratorChanged, all of which read m_Model. The commands
            // are created last, so GotFocusCommand and LostFocusCommand are null while the lists
            // are loading.
            LadeModel();
            LadePvModulHersteller();
            InitModulbilder();
            InitCommands();
        }

        #region EventHandler Subscriptions
        private void ProjektSpeichern(Object p_Obj)
        {
            DatenInProjektSpeichern();
        }
        private void ProjektGeladen(IProjekt p_Obj)
        {
            DatenAusProjektLaden();
        }

        /// <summary>
        /// An empty property name tells the bindings that every property changed, so all texts and
        /// number formats are read again after the culture switch.
        /// </summary>
        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            TranslationManager.Instance.CurrentCulture = p_CultureInfo;
            RaisePropertyChanged(String.Empty);
        }

        /// <summary>
        /// A request to save just this sub-generator is handled the same way as saving the whole
        /// project.
        /// </summary>
        private void SpeichereTeilgenerator(Object p_Obj)
        {
            DatenInProjektSpeichern();
        }

        /// <summary>
        /// löst aus, sobald eine neue Datenbank geladen wurde
        /// lädt die Hersteller neu
        /// </summary>
        /// <param name="p_Payload"></param>
        private void DatenbankenNeugeladen(Object p_Payload)
        {
            // The wait cursor stays until the using block ends, including the early returns below.
            using (omron.common.CustomCursor.DoWaitCursor)
            {
                IAntwortObjekt<ObservableCollection<IHerstellerM>> antwortModelHersteller;
                ObservableCollection<IHerstellerVm> viewModelHersteller;
                IAntwortObjekt<IHerstellerVm> antwortViewModelHersteller;
                IHerstellerVm herstellerVm;

                IAntwortObjekt<ObservableCollection<IPvModulM>> antwortModelModul;
                ObservableCollection<IPvModulVm> viewModelModul;
                IPvModulVm modulVm;
                IAntwortObjekt<IPvModulVm> antwortViewModelModul;

                IHerstellerVm currentHersteller = null;
                IPvModulVm currentModul = null;

                // The previous selections are taken before the views are replaced, so they can be
                // looked up again by Id and ArtNr in the reloaded data.
                if (HerstellerListe != null)
                {
                    currentHersteller = HerstellerListe.CurrentItem as IHerstellerVm;
                }

                if (ModulListe != null)
                {
                    currentModul = ModulListe.CurrentItem as IPvModulVm;
                }


                // If the fetch fails, the old maker and module lists stay as they were.
                antwortModelHersteller = m_GeneratorService.GetPvModulHersteller(true);
                if (!antwortModelHersteller.Erfolgreich) return;

                viewModelHersteller = new ObservableCollection<IHerstellerVm>();
                foreach (IHerstellerM model in antwortModelHersteller.Daten)
                {
                    // Makers whose view model cannot be built are left out of the new list.
                    antwortViewModelHersteller = m_GeneratorService.GetHerstellerVm(model);
                    if (antwortViewModelHersteller.Erfolgreich)
                    {
                        viewModelHersteller.Add(antwortViewModelHersteller.Daten);
                    }
                }

                HerstellerListe = new ListCollectionView(viewModelHersteller);
                HerstellerListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
                if (currentHersteller != null)
                {
                    // SingleOrDefault throws when two makers share the Id; when the old maker is
                    // gone, the sorted view keeps the current item it already had.
                    herstellerVm = viewModelHersteller.SingleOrDefault(p_H => p_H.Id.Equals(currentHersteller.Id));
                    if (herstellerVm != null)
                    {
                        HerstellerListe.MoveCurrentTo(herstellerVm);
                    }
                }
                else
                {
                    HerstellerListe.MoveCurrentToFirst();
                }

                // currentHersteller is read again here; with an empty maker list there is none
                // and no module list to load.
                currentHersteller = HerstellerListe.CurrentItem as IHerstellerVm;
                // The handler is attached only after the selection, so the moves above do not
                // trigger HerstellerListeCurrentChanged; the module list is instead loaded
                // explicitly below.
                HerstellerListe.CurrentChanged += HerstellerListeCurrentChanged;
                if (currentHersteller == null) return;

                // Writes the maker Id into the model through the property setter, which also
                // notifies the binding.
                ModulHersteller = currentHersteller.Id;
                antwortModelModul = m_GeneratorService.GetPvModulTypen(currentHersteller);
                if (!antwortModelModul.Erfolgreich) return;

                viewModelModul = new ObservableCollection<IPvModulVm>();
                foreach (IPvModulM model in antwortModelModul.Daten)
                {
                    antwortViewModelModul = m_GeneratorService.GetModulVm(model);
                    if (antwortViewModelModul.Erfolgreich)
                    {
                        viewModelModul.Add(antwortViewModelModul.Daten);
                    }
                }

                ModulListe = new ListCollectionView(viewModelModul);
                // Unlike the maker list, the handler is attached before the sort and the
                // selection, so the model takes the module the list shows, with its reloaded data.
                ModulListe.CurrentChanged += ModulListeCurrentChanged;
                ModulListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
                if (currentModul != null)
                {
                    // Modules are matched by ArtNr, compared with Equals and so case-sensitively,
                    // unlike the case-insensitive match in DatenAusProjektLaden.
                    modulVm = viewModelModul.SingleOrDefault(m => m.ArtNr.Equals(currentModul.ArtNr));
                    if (modulVm != null)
                    {
                        ModulListe.MoveCurrentTo(modulVm);

                    }
                }
                else
                {
                    ModulListe.MoveCurrentToFirst();
                }


                // TkLeerlaufspannung depends on the module now in the model, so its binding is
                // refreshed once the module list is rebuilt.
                RaisePropertyChanged(() => TkLeerlaufspannung);

                OnGeneratorChanged();
            }
        }
        #endregion


        /// <summary>
        /// Publishes the localisation ResourceManager together with the focused field's property
        /// name, which serves as the key of the help text to show.
        /// </summary>
        private void GotFocus(String p_PropertyName)
        {
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<System.Resources.ResourceManager, string>(Resources.ResourceManager, p_PropertyName));
        }
        /// <summary>
        /// On leaving a field, the help goes back to the general text for this view.
        /// </summary>
        private void LostFocus()
        {
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<System.Resources.ResourceManager, string>(Resources.ResourceManager, "Meldung_GeneratorOberflaeche"));
        }

        #region Commands
        /// <summary>
        /// Both commands only publish help-text events and have no CanExecute condition.
        /// </summary>
        private void InitCommands()
        {
            GotFocusCommand = new DelegateCommand<String>(GotFocus);
            LostFocusCommand = new DelegateCommand(LostFocus);
        }

        public DelegateCommand<String> GotFocusCommand
        {
            get
            {
                return m_GotFocusCommand;
            }
            set
            {
                m_GotFocusCommand = value;
                RaisePropertyChanged(() => GotFocusCommand);
            }
        }

        public DelegateCommand LostFocusCommand
        {
            get
            {
                return m_LostFocusCommand;
            }
            set
            {
                m_LostFocusCommand = value;
                RaisePropertyChanged(() => LostFocusCommand);
            }
        }
        #endregion

        #region Model
        /// <summary>
        /// loads the model
        /// </summary>
        private void LadeModel()
        {
            IAntwortObjekt<IGeneratorM> antwort;

            // When the service fails, m_Model stays null; TkLeerlaufspannung returns an empty
            // string in that case.
            antwort = m_GeneratorService.GetModel();
            if (antwort.Erfolgreich)
            {
                m_Model = antwort.Daten;
            }
        }
        #endregion

        #region PV-Modul-Hersteller-Liste  
        private void LadePvModulHersteller()
        {
            IAntwortObjekt<ObservableCollection<IHerstellerM>> antwortModel;
            ObservableCollection<IHerstellerVm> viewModels;
            IAntwortObjekt<IHerstellerVm> antwort;

            // Called with false here and with true after a database reload.
            antwortModel = m_GeneratorService.GetPvModulHersteller(false);
            if (!antwortModel.Erfolgreich) return;

            viewModels = new ObservableCollection<IHerstellerVm>();
            foreach (IHerstellerM model in antwortModel.Daten)
            {
                antwort = m_GeneratorService.GetHerstellerVm(model);
                if (antwort.Erfolgreich)
                {
                    viewModels.Add(antwort.Daten);
                }
            }

            //collection view ist mit sortier ability ausgestattet wihtout any extra wrapping
            HerstellerListe = new ListCollectionView(viewModels);
            HerstellerListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
            // The handler is attached before MoveCurrentToFirst and Refresh, so during
            // construction the first maker in name order sets ModulHersteller and loads its
            // modules.
            HerstellerListe.CurrentChanged += HerstellerListeCurrentChanged;

            HerstellerListe.MoveCurrentToFirst();
            HerstellerListe.Refresh();
        }



        /// <summary>
        /// Reacts only when the sender is a ListCollectionView whose current item is a maker; with
        /// no current item, neither the model nor the module list changes.
        /// </summary>
        private void HerstellerListeCurrentChanged(Object p_Sender, EventArgs p_E)
        {
            var sender = p_Sender as ListCollectionView;
            if (sender == null) return;
            var hersteller = sender.CurrentItem as IHerstellerVm;
            if (hersteller == null) return;
            ModulHersteller = hersteller.Id;
            // Replaces ModulListe with the modules of the new maker and selects the first one,
            // which updates m_Model.Modul before OnGeneratorChanged reads the list.
            LadePvModuleTypen(hersteller);
            OnGeneratorChanged();
        }
        #endregion
        #region PV-Modul-Typ-Liste
        /// <summary>
        /// Builds a new module view for the given maker each time it is called; modules whose view
        /// model fails are skipped.
        /// </summary>
        private void LadePvModuleTypen(IHerstellerVm p_Hersteller)
        {
            if (p_Hersteller != null)
            {
                IAntwortObjekt<ObservableCollection<IPvModulM>> antwortModel;
                ObservableCollection<IPvModulVm> viewModels;
                IAntwortObjekt<IPvModulVm> antwort;

                antwortModel = m_GeneratorService.GetPvModulTypen(p_Hersteller);
                if (!antwortModel.Erfolgreich) return;

                viewModels = new ObservableCollection<IPvModulVm>();
                foreach (IPvModulM model in antwortModel.Daten)
                {
                    antwort = m_GeneratorService.GetModulVm(model);
                    if (antwort.Erfolgreich)
                    {
                        viewModels.Add(antwort.Daten);
                    }
                }

                //collection view ist mit sortier ability ausgestattet wihtout any extra wrapping
                ModulListe = new ListCollectionView(viewModels);
                // Attached before the sort and MoveCurrentToFirst below, so those steps run
                // ModulListeCurrentChanged and the first module in name order goes into the model.
                ModulListe.CurrentChanged += ModulListeCurrentChanged;

                RaisePropertyChanged(() => TkLeerlaufspannung);
            }
            ModulListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
            ModulListe.MoveCurrentToFirst();
        }


        /// <summary>
        /// Copies the selected module into the model and stores its ArtNr as ModulTyp, which the
        /// computed properties use to look the module up again.
        /// </summary>
        private void ModulListeCurrentChanged(Object p_Sender, EventArgs p_E)
        {
            IPvModulVm currentModul = ModulListe.CurrentItem as IPvModulVm;
            if (currentModul != null)
            {
                m_Model.Modul = currentModul.GetModel();
                ModulTyp = currentModul.ArtNr;
                // Modules with the DUENNFILM or TANDEM cell type raise the ZelltypUnzulaessig
                // warning; any other module clears a warning shown earlier.
                if (currentModul.GetModel().Zelltyp.Equals(Zellen.DUENNFILM.TextKey) || currentModul.GetModel().Zelltyp.Equals(Zellen.TANDEM.TextKey))
                {
                    m_EventAggregator.GetEvent<WarnungEvent>().Publish(Warnmeldung.ZelltypUnzulaessig);
                }
                else m_EventAggregator.GetEvent<ClearWarnungEvent>().Publish(null);
            }

            // These properties are computed from the current module, so they are re-raised even
            // when no module is current.
            RaisePropertyChanged(() => TkLeerlaufspannung);
            RaisePropertyChanged(() => Image);
            RaisePropertyChanged(() => MaxNennleistung);
            RaisePropertyChanged(() => Nennleistung);
            OnGeneratorChanged();
        }
        #endregion
        #region Projekt aktualisieren
        private void DatenInProjektSpeichern()
        {
            // Nothing is saved unless a module is selected; the saved values come from m_Model,
            // which the property setters and list handlers keep up to date.
            if (ModulListe == null) return;
            IPvModulVm currentModul = ModulListe.CurrentItem as IPvModulVm;
            if (currentModul == null) return;

            m_VerwaltungsService.SpeicherTeilgenerator(m_Model.Nummer, m_Model.ModulHersteller, m_Model.ModulTyp,
                                                       m_Model.ModulAnzahl, m_Model.Neigung, m_Model.Ausrichtung, m_Model.Modul);
        }

        private void DatenAusProjektLaden()
        {
            // The sub-generator is looked up by the model's Nummer, so GeneratorNummer has to be
            // set before this runs.
            ITeilgenerator project = m_VerwaltungsService.LadeTeilgenerator(m_Model.Nummer);
            if (project == null)
            {
                // With no saved sub-generator under this number, the model is reset and the first
                // maker is selected, which reloads its modules; the Refresh runs the handler also
                // when the first maker was already selected, so the model takes maker and module.
                m_GeneratorService.ResetModel(ref m_Model);
                HerstellerListe.MoveCurrentToFirst();
                HerstellerListe.Refresh();
                RaisePropertyChanged(String.Empty);
                OnGeneratorChanged();
                return;
            }
            // Selecting the saved maker runs HerstellerListeCurrentChanged, which replaces
            // ModulListe with that maker's modules, so the loop below walks the new list. If
            // several entries match, the last one stays selected.
            foreach (HerstellerVm item in HerstellerListe)
            {
                if (item.Id.Equals(project.PvModulHersteller, StringComparison.CurrentCultureIgnoreCase))
                {
                    HerstellerListe.MoveCurrentTo(item);
                }
            }

            foreach (IPvModulVm item in ModulListe)
            {
                // The saved ArtNr is compared case-insensitively under the current culture.
                if (item.ArtNr.Equals(project.PvModulSolSArtNr, StringComparison.CurrentCultureIgnoreCase))
                {
                    ModulListe.MoveCurrentTo(item);
                }
            }
            // These values are written straight into the model, so their setters do not run; the
            // RaisePropertyChanged below refreshes the bindings, and OnGeneratorChanged publishes
            // the values when they differ from the model's, so selecting an unchanged
            // sub-generator publishes nothing.
            Boolean geaendert = m_Model.ModulAnzahl != project.Modulanzahl || m_Model.Neigung != project.Neigung || m_Model.Ausrichtung != project.Ausrichtung;
            m_Model.ModulAnzahl = project.Modulanzahl;
            m_Model.Neigung = project.Neigung;
            m_Model.Ausrichtung = project.Ausrichtung;


            // Refreshes every binding, including ModulAnzahl, Neigung and Ausrichtung, whose
            // setters were bypassed.
            RaisePropertyChanged(String.Empty);
            if (geaendert) OnGeneratorChanged();
        }
        #endregion

        #region Modulbilder
        /// <summary>
        /// Init the modul pictures
        /// </summary>
        private void InitModulbilder()
        {
            // Builds 91 paths, Modul00.png to Modul90.png. The two-digit padding keeps the sorted
            // order numeric, so each list position equals the number in the name, which is what
            // the Neigung setter relies on.
            var imageNames = new List<string>();
            Assembly assembly = Assembly.GetExecutingAssembly();
            for (var i = 0; i <= 90; i++)
            {
                imageNames.Add(String.Format(@"..\images\Module\Modul{0:00}.png", i));
            }
            imageNames.Sort();

            var imageCol = new ObservableCollection<string>(imageNames);
            ModulbilderListe = new ListCollectionView(imageCol);
        }
        public ICollectionView ModulbilderListe
        {
            get { return m_ModulbilderListe; }
            private set
            {
                m_ModulbilderListe = value;
                RaisePropertyChanged(() => ModulbilderListe);
            }
        }
        #endregion


        #region PropertyChanged
        /// <summary>
        /// Runs when Selected turns false: the view's values are written into the project before
        /// another sub-generator is shown.
        /// </summary>
        private void OnNavigatedFrom()
        {
            DatenInProjektSpeichern();
        }
        /// <summary>
        /// Runs when Selected turns true: the values stored for this Nummer are loaded into the
        /// view.
        /// </summary>
        private void OnNavigatedTo()
        {
            DatenAusProjektLaden();
        }

        /// <summary>
        /// Text that is not an integer is ignored: the model keeps its number and no change is
        /// raised.
        /// </summary>
        public String GeneratorNummer
        {
            get
            {
                return m_Model.Nummer.ToString(CultureInfo.CurrentUICulture.NumberFormat);
            }
            set
            {
                Int32 number;
                if (!Int32.TryParse(value, out number))
                {
                    return;
                }
                m_Model.Nummer = number;
                RaisePropertyChanged(() => GeneratorNummer);
            }
        }

        public ICollectionView HerstellerListe
        {
            get { return m_HerstellerListe; }

            private set
            {
                m_HerstellerListe = value;
                RaisePropertyChanged(() => HerstellerListe);
            }
        }

        public ICollectionView ModulListe
        {
            get { return m_ModulListe; }

            private set
            {
                m_ModulListe = value;
                RaisePropertyChanged(() => ModulListe);
            }
        }

        /// <summary>
        /// Holds the maker Id, not its display name; the maker list's handlers are what set it.
        /// </summary>
        public String ModulHersteller
        {
            get
            {
                return m_Model.ModulHersteller;
            }
            set
            {
                m_Model.ModulHersteller = value;
                RaisePropertyChanged(() => ModulHersteller);
            }
        }

        /// <summary>
        /// Changing the type changes the module used for the Nennleistung lookup, so that property
        /// is re-raised as well.
        /// </summary>
        public String ModulTyp
        {
            get
            {
                return m_Model.ModulTyp;
            }
            set
            {
                m_Model.ModulTyp = value;
                RaisePropertyChanged(() => ModulTyp);
                RaisePropertyChanged("Nennleistung");
            }
        }

        /// <summary>
        /// Convert.ToInt32 turns null into 0 and throws on text that is not a number; a new count
        /// changes Nennleistung, so that property is re-raised too.
        /// </summary>
        public String ModulAnzahl
        {
            get { return m_Model.ModulAnzahl.ToString(CultureInfo.CurrentUICulture.NumberFormat); }

            set
            {
                m_Model.ModulAnzahl = Convert.ToInt32(value);
                RaisePropertyChanged(() => ModulAnzahl);
                RaisePropertyChanged("Nennleistung");
                OnGeneratorChanged();
            }
        }

        /// <summary>
        /// Read and written with the invariant culture, so the decimal separator is always a point,
        /// unlike Nennleistung, which follows the UI culture.
        /// </summary>
        public String Neigung
        {
            get { return m_Model.Neigung.ToString(CultureInfo.InvariantCulture); }

            set
            {
                m_Model.Neigung = Convert.ToDouble(value, CultureInfo.InvariantCulture);
                // The image position is the tilt rounded to whole degrees.
                ModulbilderListe.MoveCurrentToPosition((Int32)Math.Round(m_Model.Neigung));
                RaisePropertyChanged(() => Neigung);
                OnGeneratorChanged();
            }
        }

        public String Ausrichtung
        {
            get { return m_Model.Ausrichtung.ToString(CultureInfo.InvariantCulture); }
            set
            {
                m_Model.Ausrichtung = Convert.ToDouble(value, CultureInfo.InvariantCulture);
                RaisePropertyChanged(() => Ausrichtung);
                OnGeneratorChanged();
            }
        }
        /// <summary>
        /// Eine .Netz-Darstellung der Nennleistung (keine doppelten Nachkommastellen).
        /// Zur normalisierung wird immer der Wert in Watt in kW berechnet.
        /// Die Eingabe der Nennleistung ist aus diesem Grund ferhler behaftet (z.B. Eingabe 5.6, Ausgabe 6.222)
        /// </summary>
        public String Nennleistung
        {
            // Computes DcNennleistungW * ModulAnzahl / 1000 for the module in ModulTyp and shows
            // it with two decimals in the UI culture; when the lookup fails, it shows zero.
            get
            {
                var antwort = m_GeneratorService.GetPvModul(m_Model.ModulTyp);
                Double nennleistung = 0;
                if (antwort.Erfolgreich && antwort.Daten != null)
                {
                    nennleistung = (antwort.Daten.DcNennleistungW * m_Model.ModulAnzahl) / 1000;
                }
                return nennleistung.ToString("F2", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
            set
            {
                Double nennleistung = 0;
                // Text that does not parse in the UI culture, or a module that cannot be found,
                // leaves the count unchanged.
                if (!Double.TryParse(value, NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out nennleistung))
                {
                    return;
                }
                var antwort = m_GeneratorService.GetPvModul(m_Model.ModulTyp);
                if (!antwort.Erfolgreich || antwort.Daten == null)
                {
                    return;
                }
                //max nennleistung in W berechnen (damit wird dann 9999 module berechnet
                var maxnennleistung = antwort.Daten.DcNennleistungW * C_MAXANZMODULE;

                // The entered kW value is capped at the output of 9999 modules before it is turned
                // back into a count.
                if ((nennleistung * 1000) > maxnennleistung)
                {
                    nennleistung = maxnennleistung / 1000;
                } //else normal formel
                // The kW value becomes the nearest whole module count, so the value shown
                // afterwards is a multiple of one module's output. Example: 5.6 kW with 250 W
                // modules gives 5600 / 250 = 22.4, which rounds to 22 modules. Math.Round without
                // a mode rounds halves to even, so 22.5 also becomes 22.
                m_Model.ModulAnzahl = (Int32)Math.Round((nennleistung * 1000) / (antwort.Daten.DcNennleistungW), 0);

                RaisePropertyChanged(() => ModulAnzahl);
                RaisePropertyChanged(() => Nennleistung);
                OnGeneratorChanged();
            }
        }

        /// <summary>
        /// The largest value the Nennleistung setter accepts for the current module, or 0 when the
        /// module cannot be found.
        /// </summary>
        public Double MaxNennleistung
        {
            get
            {
                var antwort = m_GeneratorService.GetPvModul(m_Model.ModulTyp);
                if (!antwort.Erfolgreich || antwort.Daten == null)
                {
                    return 0;
                }
                return (antwort.Daten.DcNennleistungW * C_MAXANZMODULE) / 1000;
            }
        }

        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung des ausgewählten PV-Moduls mit einer Genauigkeit von 0,0001
        /// der wird verwendet für die laenderQs in Übersicht
        /// eigentlich will ich nie gesetzt werden, aber das Binding will eins...
        /// </summary>
        public String TkLeerlaufspannung
        {
            // Shown with four decimals; there is no backing value, so the setter only raises the
            // change to make the binding read the getter again.
            get
            {
                if (m_Model == null)
                {
                    return String.Empty;
                }
                var antwort = m_GeneratorService.GetPvModul(m_Model.ModulTyp);
                if (!antwort.Erfolgreich || antwort.Daten == null)
                {
                    return String.Empty;
                }
                return antwort.Daten.TkLeerlaufspannungMvProK.ToString("F4", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
            set
            {
                RaisePropertyChanged(() => TkLeerlaufspannung);
            }
        }

        /// <summary>
        /// The picture is chosen by the cell type of the module currently selected in ModulListe;
        /// an empty string comes back when nothing is selected or the lookup fails.
        /// </summary>
        public String Image
        {
            get
            {
                String res = @"..\modulbilder\";
                IPvModulVm m;
                IAntwortObjekt<IPvModulM> antwortObj;

                m = ModulListe.CurrentItem as IPvModulVm;
                if (m == null)
                {
                    return String.Empty;
                }

                antwortObj = m_GeneratorService.GetPvModul(m.ArtNr);
                if (!antwortObj.Erfolgreich || antwortObj.Daten == null)
                {
                    return String.Empty;
                }

                switch (antwortObj.Daten.Zelltyp)
                {
                    // Only these two cell-type values have their own picture; every other value
                    // falls through to rest.jpg.
                    case "ZELLENTYP_MONOKRISTALLIEN":
                        res = String.Format(@"{0}si_mono.jpg", res);
                        break;
                    case "ZELLENTYP_POLYKRISTALLIEN":
                        res = String.Format(@"{0}si_poly.jpg", res);
                        break;
                    default:
                        res = String.Format(@"{0}rest.jpg", res);
                        break;
                }

                return res;
            }
        }

        /// <summary>
        /// The view sets this when the sub-generator is shown or left. Only a real change triggers
        /// the load or the save, and setting the same value again does nothing.
        /// </summary>
        public Boolean Selected
        {
            get
            {
                return m_Selected;
            }

            set
            {
                if (m_Selected != value) //falls irgendjemand auch mal nen neu-setzen auf den selben wert macht
                {
                    m_Selected = value;
                    if (m_Selected)
                    {
                        OnNavigatedTo();
                    }
                    else
                    {
                        OnNavigatedFrom();
                    }
                    RaisePropertyChanged(() => Selected);
                }
            }
        }
        #endregion


        /// <summary>
        /// Event Publish
        /// falls sich der view ändert, wird ein neuer event gesendet - sonst nichts
        /// </summary>
        private void OnGeneratorChanged()
        {
            // Publishes Nummer, ModulAnzahl, the selected module's name (empty if none), Neigung
            // and Ausrichtung as one tuple each time it runs.
            IPvModulVm p = ModulListe.CurrentItem as IPvModulVm;
            m_EventAggregator.GetEvent<GeneratorChangedEvent>().Publish
                (new Tuple<Int32, Int32, String, Double, Double>
                (m_Model.Nummer,
                m_Model.ModulAnzahl,
                p == null ? String.Empty : p.Name,
                m_Model.Neigung,
                m_Model.Ausrichtung));

            IGeneratorStandort standort = m_VerwaltungsService.LadeGeneratorStandort();
            String land;

            land = m_VerwaltungsService.LadeLand();
            // Only when LadeLand returns "10131" and the location's DenmarkKp100LOnly flag is set
            // is the extra overview message published, in the default text colour.
            if (String.Equals(land, "10131"))
            {
                if (standort.DenmarkKp100LOnly)
                {
                    m_EventAggregator.GetEvent<ShowUebersichtNachricht>().Publish(new Tuple<String, System.Resources.ResourceManager, Brush>("Meldung_GeneratorOberflaeche_DenmarkKp100L", Resources.ResourceManager, new SolidColorBrush(TextColors.TextDefault)));
                }

            }
        }
    }
}
