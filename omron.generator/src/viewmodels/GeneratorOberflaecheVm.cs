/*
 * View model for the generator page. It binds a country list, a site list and a list of
 * reactive-power types to a model obtained from the data service, and keeps them in step with the
 * project and the rest of the application through Prism events. The constructor loads the model,
 * the commands, the countries and the two cos phi types, then subscribes to the project-load,
 * project-save, language and database-reload events. Loading a project restores the country, then
 * the site, then the generator values. Choosing a country reloads the sites, choosing a site
 * recomputes the irradiation adjustment range and position, and navigating away saves everything
 * through the data service.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Resources;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Input;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.controls;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.generator.events;
using omron.generator.localization;
using omron.generator.views;
using omron.styles;
using Galnelio.Typ;


namespace omron.generator.viewmodels
{
    /// <summary>
    /// Implements INavigationAware, so region navigation calls into it on arrival and departure.
    /// IsNavigationTarget returns true, so navigation to this view reuses the instance.
    /// </summary>
    public class GeneratorOberflaecheVm : Microsoft.Practices.Prism.ViewModel.NotificationObject, IGeneratorOberflaecheVm, INavigationAware
    {
        /// <summary>
        /// Supplies the model and stores project name, country, site and all generator values.
        /// GetModel is called again on each project load.
        /// </summary>
        private readonly IGeneratorOberflaecheService m_DataService;
        private readonly IEventAggregator m_EventAggregator;
        /// <summary>
        /// Not readonly because ProjektGeladen replaces it. Only the Projektname, CosPhi and
        /// EinstrahlungsAnpassung getters check it for null; all other members dereference it
        /// directly.
        /// </summary>
        private IGeneratorOberflaecheM m_Model;
        private readonly IStandortService m_StandortService;
        /// <summary>
        /// Used as a service locator: filters, cos phi entries, the generator service and the named
        /// menu button are resolved from it when needed.
        /// </summary>
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Each of the three views is replaced by a new view on reload, never refilled. The
        /// CurrentChanged handler is attached to every new view by the code that creates it.
        /// </summary>
        private ICollectionView m_LandListe;
        private ICollectionView m_OrtListe;
        private ICollectionView m_CosPhiListe;
        private Microsoft.Practices.Prism.Commands.DelegateCommand<string> m_GotFocusCommand;
        private Microsoft.Practices.Prism.Commands.DelegateCommand m_LostFocusCommand;
        private ICommand m_GeneratorChangedCommand;

        /// <summary>
        /// Bound to input fields with a resource key as parameter. On focus that key becomes the
        /// help text; on losing focus the page's default help key is published again.
        /// </summary>
        public Microsoft.Practices.Prism.Commands.DelegateCommand<string> GotFocusCommand
        {
            get { return m_GotFocusCommand; }
            set
            {
                m_GotFocusCommand = value;
                RaisePropertyChanged(() => GotFocusCommand);
            }
        }

        public Microsoft.Practices.Prism.Commands.DelegateCommand LostFocusCommand
        {
            get { return m_LostFocusCommand; }
            set
            {
                m_LostFocusCommand = value;
                RaisePropertyChanged(() => LostFocusCommand);
            }
        }

        /// <summary>
        /// The parameter is the GeneratorV view. Its DataContext must be an IGeneratorVm, otherwise
        /// the command does nothing.
        /// </summary>
        public ICommand GeneratorChangedCommand
        {
            get { return m_GeneratorChangedCommand; }
            private set
            {
                m_GeneratorChangedCommand = value;
                RaisePropertyChanged(() => GeneratorChangedCommand);
            }
        }

        public GeneratorOberflaecheVm(IGeneratorOberflaecheService p_DataService, 
            IEventAggregator p_EventAggregator, IStandortService p_StandortService, 
            IUnityContainer p_UnityContainer, IHilfeService p_HilfeService)
        {
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;
            m_StandortService = p_StandortService;
            m_UnityContainer = p_UnityContainer;
            
            // Loaded before the lists are built, because the list handlers and the bound getters
            // read and write this model.
            m_Model = m_DataService.GetModel();
            InitCommands();
            LadeLaender();
            LadeCosPhiTypen();

            // Subscribed only after the model and lists exist, because every handler reads them.
            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(ProjektGeladen);
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Subscribe(ProjektSpeichern);
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
            m_EventAggregator.GetEvent<DatenbankNeugeladenEvent>().Subscribe(DatenbankenNeugeladen);
            // Announces arrival on the page and sets its default help text. OnNavigatedTo repeats
            // both for later visits.
            m_EventAggregator.GetEvent<NavigatedToGeneratorOberflaecheEvent>().Publish(null);
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<ResourceManager, string>(localization.Resources.ResourceManager,"Meldung_GeneratorOberflaeche"));
        }

        /// <summary>
        /// Handles the project-save event and is also called with null when navigating away.
        /// Project name and country are stored through their own calls; site id and all generator
        /// values go in one call. The irradiation adjustment is stored here as well as at once in
        /// its setter.
        /// </summary>
        private void ProjektSpeichern(object p_Obj)
        {
            SpeicherProjektnamenInProjekt();
            SpeichereLandInProjekt();

            m_DataService.SpeicherGeneratorStandort(
                m_Model.Ort,
                m_Model.PhasenschieflastBeachten,
                m_Model.ModultemperaturMin,
                m_Model.ModultemperaturMax,
                m_Model.PhasenschieflastGlobal,
                m_Model.BlindleistungsFaktor,
                m_Model.CosPhi,
                m_Model.LeistungsverhaeltnisMin,
                m_Model.LeistungsverhaeltnisMax,
                m_Model.DenmarkKp100LOnly,
                m_Model.EinstrahlungsAnpassungMin,
                m_Model.EinstrahlungsAnpassungMax,
                m_Model.EinstrahlungsAnpassung);
        }

        /// <summary>
        /// Rebuilds page state from the data service after a project load. OnNavigatedTo also calls
        /// it with null when no model exists yet. The country must be restored before the site,
        /// because selecting the country rebuilds OrtListe, which LadeStandortAusProjekt then
        /// searches. Stored generator values are read back only when a project object is passed.
        /// </summary>
        private void ProjektGeladen(IProjekt p_Obj)
        {
            // A new model instance; everything below is written into it, and the final
            // notification refreshes all bindings.
            m_Model = m_DataService.GetModel();
            LadeProjektnameAusProjekt();
            LadeLandAusProjekt();
            var ortId = LadeStandortAusProjekt();

            // Resets to the first type, which is inductive as built by LadeCosPhiTypen. If the
            // current item changes, CosPhiListeCurrentChanged writes BlindleistungsFaktor and
            // publishes a change event.
            CosPhiListe.MoveCurrentToFirst();

            // ortId is an empty string when no site was stored or the stored site was not in
            // OrtListe.
            LadeLage(ortId);

            if(p_Obj != null)
            {
                var generatorCaseData = m_DataService.LadeGeneratorStandort();
                // Values are written to the model directly, not through the setters, so no change
                // event is published for each value.
                m_Model.CosPhi = generatorCaseData.CosPhi;

                // Selects the entry whose type matches the stored one. That raises
                // CosPhiListeCurrentChanged only if the entry differs from the current one, so
                // BlindleistungsFaktor is also assigned after the loop.
                foreach (var model in CosPhiListe)
                {
                    var vm = model as ICosPhiArtVm;
                    if(vm != null && vm.Art == generatorCaseData.CosPhiArt)
                    {
                        CosPhiListe.MoveCurrentTo(model);
                        break;
                    }
                }
                m_Model.BlindleistungsFaktor = generatorCaseData.CosPhiArt;
                m_Model.LeistungsverhaeltnisMax = generatorCaseData.LeistungsverhaeltnisMax;
                m_Model.LeistungsverhaeltnisMin = generatorCaseData.LeistungsverhaeltnisMin;
                m_Model.ModultemperaturMax = generatorCaseData.ModultemperaturMax;
                m_Model.ModultemperaturMin = generatorCaseData.ModultemperaturMin;
                m_Model.PhasenschieflastBeachten = generatorCaseData.PhasenschieflastBeachten;
                m_Model.PhasenschieflastGlobal = generatorCaseData.PhasenschieflastGlobal;
                m_Model.EinstrahlungsAnpassungMin = generatorCaseData.EinstrahlungsAnpassungMin;
                m_Model.EinstrahlungsAnpassungMax = generatorCaseData.EinstrahlungsAnpassungMax;
                m_Model.EinstrahlungsAnpassung = generatorCaseData.EinstrahlungsAnpassung;

                // A stored Kp100L flag is kept only when the stored country id is 10131. For
                // example, another country with stored true ends up false. This goes through the
                // property setter, so the overview message is shown or cleared.
                if (!string.Equals(m_DataService.LadeLand(), "10131") && generatorCaseData.DenmarkKp100LOnly)
                {
                    DenmarkKp100LOnly = false;
                }
                else
                {
                    DenmarkKp100LOnly = generatorCaseData.DenmarkKp100LOnly;
                }
            }

            // An empty property name makes WPF re-read every bound property.
            RaisePropertyChanged(string.Empty);
        }

        public bool IsNavigationTarget(NavigationContext p_NavigationContext)
        {
            return true;
        }

        /// <summary>
        /// Saves page state on every navigation away, then asks listeners to save generator data.
        /// </summary>
        public void OnNavigatedFrom(NavigationContext p_NavigationContext)
        {
            ProjektSpeichern(null);
            m_EventAggregator.GetEvent<SpeichereGeneratorEvent>().Publish(null);
        }

        public void OnNavigatedTo(NavigationContext p_NavigationContext)
        {
            m_EventAggregator.GetEvent<NavigatedToGeneratorOberflaecheEvent>().Publish(null);
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<ResourceManager, string>(localization.Resources.ResourceManager, "Meldung_GeneratorOberflaeche"));

            //if you open a new Projekt, the model is null and must be loaded
            if(m_Model == null)
                ProjektGeladen(null);
        }

        /// <summary>
        /// p_PropertyName serves as a key into this assembly's resources for the help text.
        /// </summary>
        private void GotFocus(string p_PropertyName)
        {
            m_EventAggregator.GetEvent<HelpTextChangedEvent>()
                .Publish(new Tuple<ResourceManager, string>(localization.Resources.ResourceManager, p_PropertyName));
        }

        private void LostFocus()
        {
            m_EventAggregator.GetEvent<HelpTextChangedEvent>()
                .Publish(new Tuple<ResourceManager, string>(localization.Resources.ResourceManager, "Meldung_GeneratorOberflaeche"));
        }

        /// <summary>
        /// Always executable; ExecuteGeneratorChanged does the filtering itself.
        /// </summary>
        private bool CanExecuteGeneratorChanged(GeneratorV o)
        {
            return true;
        }

        /// <summary>
        /// Publishes a warning when the module chosen for a generator has thin-film or tandem
        /// cells, and clears the warning for any other cell type. A failed or empty module lookup
        /// returns early and publishes neither event.
        /// </summary>
        private void ExecuteGeneratorChanged(GeneratorV o)
        {
            var generator = o.DataContext as IGeneratorVm;
            if (generator == null)
            {
                return;
            }

            // Resolved on each call rather than injected through the constructor.
            var generatorDataService = m_UnityContainer.Resolve<IGeneratorService>();
            var antwortModul = generatorDataService.GetPvModul(generator.ModulTyp);
            if (!antwortModul.Erfolgreich || antwortModul.Daten == null)
            {
                return;
            }

            // Compares the module's cell type with the text keys of the two cell types.
            if (antwortModul.Daten.Zelltyp.Equals(Zellen.DUENNFILM.TextKey) || antwortModul.Daten.Zelltyp.Equals(Zellen.TANDEM.TextKey))
            {
                m_EventAggregator.GetEvent<WarnungEvent>().Publish(Warnmeldung.GeneratorMitFalscherZelltechnologieAusgewaehlt);
            }
            else
            {
                m_EventAggregator.GetEvent<ClearWarnungEvent>().Publish(null);
            }
        }

        private void InitCommands()
        {
            GotFocusCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand<string>(GotFocus);
            LostFocusCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand(LostFocus);
            GeneratorChangedCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand<GeneratorV>(ExecuteGeneratorChanged, CanExecuteGeneratorChanged);
        }

        /// <summary>
        /// Switches the translation culture, clears the text of the menu button registered as
        /// "GeneratorButton", and refreshes all bindings so that translated texts are read again.
        /// </summary>
        private void SpracheChanged(System.Globalization.CultureInfo p_CultureInfo)
        {
            TranslationManager.Instance.CurrentCulture = p_CultureInfo;

            var standortButton = m_UnityContainer.Resolve<HauptmenueButton>("GeneratorButton");
            standortButton.Text = String.Empty;
            RaisePropertyChanged(string.Empty);
        }

        /// <summary>
        /// After a database reload, rebuilds both lists while keeping the current country and site.
        /// The old selections are matched by Id, and the new instances replace them, because the
        /// old objects are not in the new lists. If no countries load, the method returns and both
        /// old lists stay. If no sites load, the new country list stays, but the old site list
        /// stays too and no country event is published.
        /// </summary>
        private void DatenbankenNeugeladen(object p_Payload)
        {

            IKategorieVm currentKategorie = null;
            IStandortVm currentStandort = null;

            if(LandListe != null)
            {
                currentKategorie = LandListe.CurrentItem as IKategorieVm;
            }

            if(OrtListe != null)
            {
                currentStandort = OrtListe.CurrentItem as IStandortVm;
            }

            var antwortLaender = m_StandortService.GetLaender();
            var lst = new ObservableCollection<IKategorieVm>();

            if (!antwortLaender.Erfolgreich || antwortLaender.Daten == null || antwortLaender.Daten.Count == 0) return;

            foreach (var kategorie in antwortLaender.Daten)
            {
                var antwortKategorie = m_StandortService.GetKategorieVm(kategorie);
                if(antwortKategorie.Erfolgreich && antwortKategorie.Daten != null)
                {
                    lst.Add(antwortKategorie.Daten);

                    if(currentKategorie != null && string.Equals(antwortKategorie.Daten.Id, currentKategorie.Id))
                    {
                        currentKategorie = antwortKategorie.Daten;
                    }
                }                
            }

            // Sorted by Name, so the order returned by the service does not matter.
            LandListe = new ListCollectionView(lst);
            LandListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));

            // With no previous selection, the first country by name is chosen.
            if (currentKategorie == null)
            {
                LandListe.MoveCurrentToFirst();
                currentKategorie = LandListe.CurrentItem as IKategorieVm;
            }
            else
            {
                LandListe.MoveCurrentTo(currentKategorie);
            }
            // Attached after positioning, so the move above does not run LandListeCurrentChanged.
            // Sites are loaded explicitly below, and the 10131 defaults set in that handler are
            // not applied here.
            LandListe.CurrentChanged += LandListeCurrentChanged;

            var filter = m_UnityContainer.Resolve<IStandortFilter>();
            filter.KategorieId = currentKategorie.Id;
            var antwortStandorte = m_StandortService.GetStandorte(filter);
            var viewModels = new ObservableCollection<IStandortVm>();

            if (!antwortStandorte.Erfolgreich || antwortStandorte.Daten == null ||
                antwortStandorte.Daten.Count <= 0) return;

            foreach(var standort in antwortStandorte.Daten)
            {
                // Sites whose raw data or view model cannot be built are skipped and left out of
                // the list.
                var antwortRohdaten = m_StandortService.GetRohdaten(standort.RohdatenId);

                if (!antwortRohdaten.Erfolgreich || antwortRohdaten.Daten == null) continue;
                var antwortStandort = m_StandortService.GetStandortVm(standort, antwortRohdaten.Daten);

                if (!antwortStandort.Erfolgreich || antwortStandort.Daten == null) continue;
                viewModels.Add(antwortStandort.Daten);

                if(currentStandort != null && string.Equals(currentStandort.Id, antwortStandort.Daten.Id))
                {
                    currentStandort = antwortStandort.Daten;
                }
            }

            OrtListe = new ListCollectionView(viewModels);
            OrtListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
            // Attached before positioning, unlike LandListe. A move that changes the current item
            // therefore runs OrtListeOnCurrentChanged, which updates the range, Ort and position.
            OrtListe.CurrentChanged += OrtListeOnCurrentChanged;

            if (currentStandort == null)
            {
                OrtListe.MoveCurrentToFirst();
            }
            else
            {
                OrtListe.MoveCurrentTo(currentStandort);
            }

            // Published with the kept or fallback country even when it did not change.
            m_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Publish(currentKategorie.Id);
        }

        /// <summary>
        /// Builds the initial country list in the constructor. Unlike DatenbankenNeugeladen it
        /// neither selects a country nor loads sites; that is left to the project load. If the
        /// service returns no countries, LandListe stays null.
        /// </summary>
        private void LadeLaender()
        {
            var antwortLaender = m_StandortService.GetLaender();
            var lst = new ObservableCollection<IKategorieVm>();

            if (!antwortLaender.Erfolgreich || antwortLaender.Daten == null || antwortLaender.Daten.Count == 0) return;

            foreach (var kategorie in antwortLaender.Daten)
            {
                var antwortKategorie = m_StandortService.GetKategorieVm(kategorie);
                if (antwortKategorie.Erfolgreich && antwortKategorie.Daten != null)
                {
                    lst.Add(antwortKategorie.Daten);
                }
            }

            LandListe = new ListCollectionView(lst);
            LandListe.CurrentChanged += LandListeCurrentChanged;
            LandListe.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
        }

        /// <summary>
        /// Runs on each country change. It reloads that country's sites, selects the first, then
        /// applies the country defaults. If no sites load, it returns before the defaults. Country
        /// id 10131 sets the Kp100L flag and a minimum power ratio of 25; any other id clears the
        /// flag and sets 80. For example, switching away from 10131 resets the minimum to 80, even
        /// if it was edited.
        /// </summary>
        private void LandListeCurrentChanged(object p_Sender, EventArgs p_E)
        {
            var currentKategorie = LandListe.CurrentItem as IKategorieVm;

            var filter = m_UnityContainer.Resolve<IStandortFilter>();
            // Without a current country, the filter is used with the KategorieId it was resolved
            // with.
            if (currentKategorie != null) filter.KategorieId = currentKategorie.Id;
            var antwortStandorte = m_StandortService.GetStandorte(filter);
            var lst = new ObservableCollection<IStandortVm>();

            if (!antwortStandorte.Erfolgreich || antwortStandorte.Daten == null ||
                antwortStandorte.Daten.Count <= 0) return;

            foreach(var standort in antwortStandorte.Daten)
            {
                var antwortRohdaten = m_StandortService.GetRohdaten(standort.RohdatenId);

                if(antwortRohdaten.Erfolgreich && antwortRohdaten.Daten != null)
                {
                    var antwortStandort = m_StandortService.GetStandortVm(standort,antwortRohdaten.Daten);

                    if(antwortStandort.Erfolgreich && antwortStandort.Daten != null)
                    {
                        lst.Add(antwortStandort.Daten);
                    }
                }
            }

            OrtListe = new ListCollectionView(lst);
            OrtListe.CurrentChanged +=OrtListeOnCurrentChanged;
            OrtListe.SortDescriptions.Add(new SortDescription("Name",ListSortDirection.Ascending));
            // Runs OrtListeOnCurrentChanged if this changes the current item.
            OrtListe.MoveCurrentToFirst();

            if (currentKategorie != null)
            {
                if (string.Equals(currentKategorie.Id, "10131"))
                {
                    DenmarkKp100LOnly = true;
                }
                else
                {
                    DenmarkKp100LOnly = false;
                }

                // Written to the model directly, so the notifications are raised by hand below; no
                // GeneratorStandortChangedEvent is published.
                m_Model.LeistungsverhaeltnisMin = string.Equals(currentKategorie.Id, "10131") ? 25 : 80;
                RaisePropertyChanged(() => LeistungsverhaeltnisMin);
                // Visibility depends on the current country, so it must be refreshed after every
                // country change.
                RaisePropertyChanged(() => DenmarkKp100LOnlyVisible);
                m_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Publish(currentKategorie.Id);
            }
        }

        /// <summary>
        /// Nothing is stored when the list is missing or no country is current, so the stored
        /// country keeps its previous value.
        /// </summary>
        private void SpeichereLandInProjekt()
        {
            if (LandListe == null) return;
            var currentKategorie = LandListe.CurrentItem as IKategorieVm;

            if (currentKategorie != null)
            {
                m_DataService.SpeichereLand(currentKategorie.Id);
            }
        }

        /// <summary>
        /// Selects the stored country, or the first one when none is stored, and makes sure
        /// LandListeCurrentChanged runs so OrtListe holds that country's sites. A stored id that is
        /// not in the list leaves the selection and the sites as they were.
        /// </summary>
        private void LadeLandAusProjekt()
        {
            var landId = m_DataService.LadeLand();
            if(string.IsNullOrEmpty(landId))
            {
                // MoveCurrentToFirst raises no CurrentChanged if the first entry is already
                // current, so the handler is called directly. When the move does change the item,
                // the handler runs twice.
                LandListe.MoveCurrentToFirst();
                LandListeCurrentChanged(LandListe, new EventArgs());
                return;
            }

            // Enumerates the view, so in sorted order; the first entry with a matching Id wins.
            var en = LandListe.GetEnumerator();

            while(en.MoveNext())
            {
                if(en.Current is IKategorieVm && ((IKategorieVm) en.Current).Id.Equals(landId))
                {
                    var warAktuell = LandListe.CurrentItem == en.Current;
                    LandListe.MoveCurrentTo(en.Current);
                    // Called explicitly when the land was already current, because no
                    // CurrentChanged is raised then and the site list would not be loaded.
                    if (warAktuell) LandListeCurrentChanged(LandListe, new EventArgs());
                    return;
                }
            }

            
        }

        /// <summary>
        /// Exactly two entries, inductive then capacitive. The view is unsorted, so
        /// MoveCurrentToFirst in ProjektGeladen selects inductive.
        /// </summary>
        private void LadeCosPhiTypen()
        {
            var lstCosPhiTyp= new List<ICosPhiArtVm>();
            var item = m_UnityContainer.Resolve<ICosPhiArtVm>();
            item.Art = CosPhiArt.INDUKTIV;
            lstCosPhiTyp.Add(item);

            item = m_UnityContainer.Resolve<ICosPhiArtVm>();
            item.Art = CosPhiArt.KAPAZITIV;
            lstCosPhiTyp.Add(item);
            CosPhiListe = new ListCollectionView(lstCosPhiTyp);
            CosPhiListe.CurrentChanged += CosPhiListeCurrentChanged;
        }

        /// <summary>
        /// Copies the chosen type into the model and announces a change to the generator values. A
        /// null current item, as before the first entry, is ignored.
        /// </summary>
        private void CosPhiListeCurrentChanged(object p_Sender, EventArgs p_E)
        {
            var currentItem = CosPhiListe.CurrentItem as ICosPhiArtVm;
            if (currentItem != null)
            {
                m_Model.BlindleistungsFaktor = currentItem.Art;
                RaisePropertyChanged(() => BlindleistungsFaktor);
                m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
            }
        }

        /// <summary>
        /// Uses the sender rather than the field, so it reads the view that raised the event.
        /// </summary>
        private void OrtListeOnCurrentChanged(object p_Sender, EventArgs p_EventArgs)
        {
            var cv = p_Sender as ICollectionView;
            if (cv == null) return;
            var vm = cv.CurrentItem as IStandortVm;

            if(vm == null) return;

            // The range runs from minus the absolute site irradiation to four times it. For
            // example, -250 or 250 gives Min -250 and Max 1000.
            var abs = Math.Abs(vm.GetEinstrahlung());
            EinstrahlungsAnpassungMin = - abs;
            EinstrahlungsAnpassungMax = 4 * abs;

            // Ort is set here; LadeLage sets it again only when the site and its raw data are
            // found.
            Ort = vm.Id;
            LadeLage(vm.Id);
            m_EventAggregator.GetEvent<OrtAuswahlChangedEvent>().Publish(vm.Id);

        }

        /// <summary>
        /// Position and yearly irradiation of the site, for a loaded project and for each site
        /// chosen in the list. If the site or its raw data is not found, the values stay.
        /// </summary>
        private void LadeLage(string p_OrtId)
        {
            var antwortStandort = m_StandortService.GetStandortById(p_OrtId);
            if (antwortStandort.Erfolgreich && antwortStandort.Daten != null)
            {
                var antwortRohdaten = m_StandortService.GetRohdaten(antwortStandort.Daten.RohdatenId);

                if(antwortRohdaten.Erfolgreich && antwortRohdaten.Daten != null)
                {
                    m_Model.Ort = antwortStandort.Daten.Id;
                    m_Model.Laengengrad = antwortRohdaten.Daten.Laengengrad;
                    m_Model.Breitengrad = antwortRohdaten.Daten.Breitengrad;
                    // Sum of all values in Einstrahlungen; for example 100, 150 and 120 give 370,
                    // shown as "370". With no entries the sum is 0.
                    m_Model.Einstrahlung = antwortRohdaten.Daten.Einstrahlungen.Select(e => e.Value).Sum();
                    RaisePropertyChanged(() => Laengengrad);
                    RaisePropertyChanged(() => Breitengrad);
                    RaisePropertyChanged(() => Einstrahlung);
                }
            }
        }

        /// <summary>
        /// Selects the stored site in OrtListe, which must already hold the stored country's sites.
        /// Returns the id when it is found, otherwise an empty string, including when no site is
        /// stored. The selection can run OrtListeOnCurrentChanged.
        /// </summary>
        private string LadeStandortAusProjekt()
        {
            var id = m_DataService.LadeStandort();
            if (id != null)
            {
                var en = OrtListe.GetEnumerator();

                while (en.MoveNext())
                {
                    // string.Equals on Id is ordinal and case-sensitive.
                    if (en.Current is IStandortVm && ((IStandortVm)en.Current).Id.Equals(id))
                    {
                        OrtListe.MoveCurrentTo(en.Current);
                        return id;
                    }
                }    
            }

            return string.Empty;
        }

        private void LadeProjektnameAusProjekt()
        {
            Projektname = m_DataService.LadeProjektnamen();
        }

        private void SpeicherProjektnamenInProjekt()
        {
            m_DataService.SpeichereProjektnamen(m_Model.Projektname);
        }

        #region Properties

        /// <summary>
        /// The getter allows a null model; the setter needs a model and notifies only on an actual
        /// change.
        /// </summary>
        public string Projektname
        {
            get { return m_Model != null ? m_Model.Projektname : string.Empty;}
            set
            {
                if (!string.Equals(m_Model.Projektname, value))
                {
                    m_Model.Projektname = value;
                    RaisePropertyChanged(() => Projektname);
                }
            }
        }

        public string Ort
        {
            get { return m_Model.Ort; }
            set
            {
                m_Model.Ort = value;
                RaisePropertyChanged(() => Ort);
            }
        }

        /// <summary>
        /// Read-only. "##0.000" always shows three decimals, e.g. 0.5 becomes "0.500", with the
        /// current culture's separator.
        /// </summary>
        public string Phasenschieflast
        {
            get { return m_Model.Phasenschieflast.ToString("##0.000"); }
        }

        /// <summary>
        /// Every assignment notifies and publishes the change event, even when the value is the
        /// same.
        /// </summary>
        public bool PhasenschieflastBeachten
        {
            get { return m_Model.PhasenschieflastBeachten; }
            set
            {
                m_Model.PhasenschieflastBeachten = value;
                RaisePropertyChanged(() => PhasenschieflastBeachten);
                m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
            }
        }

        /// <summary>
        /// Rounded to whole units for display, e.g. 1049.6 becomes "1050".
        /// </summary>
        public string Einstrahlung
        {
            get { return m_Model.Einstrahlung.ToString("##0"); }
        }

        /// <summary>
        /// Four decimals, e.g. 55.67 becomes "55.6700"; only LadeLage writes it.
        /// </summary>
        public string Breitengrad
        {
            get { return m_Model.Breitengrad.ToString("##0.0000"); }
        }

        public string Laengengrad
        {
            get { return m_Model.Laengengrad.ToString("##0.0000"); }
        }

        public string ModultemperaturMin
        {
            get { return m_Model.ModultemperaturMin.ToString("##0");}
            set
            {
                m_Model.ModultemperaturMin = System.Convert.ToDouble(value);
                RaisePropertyChanged(() => ModultemperaturMin);
                m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
            }
        }

        public string ModultemperaturMax
        {
            get { return m_Model.ModultemperaturMax.ToString("##0"); }
            set
            {
                m_Model.ModultemperaturMax = System.Convert.ToDouble(value);
                RaisePropertyChanged(() => ModultemperaturMax);
                m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
            }
        }

        /// <summary>
        /// Formatted and parsed with the thread's UI culture, so the displayed text parses back.
        /// For example, 1.5 shows as "1,50" where the comma is the decimal separator. Text that
        /// does not parse is ignored, and the event is published only when the value differs by
        /// more than double.Epsilon.
        /// </summary>
        public string PhasenschieflastGlobal
        {
            get { return m_Model.PhasenschieflastGlobal.ToString("F2", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat); }
            set
            {
                double val;
                if (!double.TryParse(value, System.Globalization.NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out val)) return;
                if(Math.Abs(m_Model.PhasenschieflastGlobal - val) > double.Epsilon)
                {
                    m_Model.PhasenschieflastGlobal = val;
                    RaisePropertyChanged(() => PhasenschieflastGlobal);
                    m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
                }
            }
        }

        public string BlindleistungsFaktor
        {
            get { return m_Model.BlindleistungsFaktor.ToString(); }
            set { RaisePropertyChanged(() => BlindleistungsFaktor); }
        }

        /// <summary>
        /// Same parse and compare rules as PhasenschieflastGlobal; the getter also allows a null
        /// model.
        /// </summary>
        public string CosPhi
        {
            get { return m_Model != null ? m_Model.CosPhi.ToString("F2", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat) : string.Empty;}
            set
            {
                double val;
                if (!double.TryParse(value, System.Globalization.NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out val)) return;
                if (Math.Abs(m_Model.CosPhi - val) > double.Epsilon)
                {
                    m_Model.CosPhi = val;
                    RaisePropertyChanged(() => CosPhi);
                    m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
                }
                
            }
        }

        /// <summary>
        /// Shown without decimals, e.g. 80.4 becomes "80", though the fraction is stored.
        /// LandListeCurrentChanged also writes it, with 25 or 80.
        /// </summary>
        public string LeistungsverhaeltnisMin
        {
            get { return m_Model.LeistungsverhaeltnisMin.ToString("F0"); }
            set
            {
                double val;
                if (!double.TryParse(value, System.Globalization.NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out val))
                    return;
                if (Math.Abs(m_Model.LeistungsverhaeltnisMin - val) > double.Epsilon)
                {
                    m_Model.LeistungsverhaeltnisMin = val;
                    RaisePropertyChanged(() => LeistungsverhaeltnisMin);
                    m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
                }
            }
        }

        public string LeistungsverhaeltnisMax
        {
            get { return m_Model.LeistungsverhaeltnisMax.ToString("F0"); }
            set
            {
                double val;
                if (!double.TryParse(value, System.Globalization.NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out val))
                    return;
                if (Math.Abs(m_Model.LeistungsverhaeltnisMax - val) > double.Epsilon)
                {
                    m_Model.LeistungsverhaeltnisMax = val;
                    RaisePropertyChanged(() => LeistungsverhaeltnisMax);
                    m_EventAggregator.GetEvent<GeneratorStandortChangedEvent>().Publish(null);
                }
            }
        }

        /// <summary>
        /// Every assignment publishes an event: the overview message with the DenmarkKp100L key in
        /// the default text colour when true, the clear event when false. No
        /// GeneratorStandortChangedEvent is published.
        /// </summary>
        public bool DenmarkKp100LOnly
        {
            get { return m_Model.DenmarkKp100LOnly; }
            set
            {
                m_Model.DenmarkKp100LOnly = value;

                if (m_Model.DenmarkKp100LOnly)
                {
                    m_EventAggregator.GetEvent<ShowUebersichtNachricht>().Publish(new Tuple<string, ResourceManager, Brush>("Meldung_GeneratorOberflaeche_DenmarkKp100L",localization.Resources.ResourceManager,new SolidColorBrush(TextColors.TextDefault)));
                }
                else
                {
                    m_EventAggregator.GetEvent<ClearUebersichtNachricht>().Publish(null);
                }

                RaisePropertyChanged(()=>DenmarkKp100LOnly);
            }
        }

        /// <summary>
        /// Computed on each read from the current country, true only for id 10131.
        /// LandListeCurrentChanged raises its notification.
        /// </summary>
        public bool DenmarkKp100LOnlyVisible
        {
            get
            {
                var currentItem = LandListe.CurrentItem as IKategorieVm;
                return currentItem != null && string.Equals(currentItem.Id,"10131");
            }
        }

        /// <summary>
        /// The irradiation adjustment range; OrtListeOnCurrentChanged sets it from site irradiation
        /// and ProjektGeladen loads it from the project. The setter is private, so bindings can
        /// only read it.
        /// </summary>
        public double EinstrahlungsAnpassungMin
        {
            get { return m_Model.EinstrahlungsAnpassungMin; }
            private set
            {
                m_Model.EinstrahlungsAnpassungMin = value;
                RaisePropertyChanged(() => EinstrahlungsAnpassungMin);
            }
        }

        public double EinstrahlungsAnpassungMax
        {
            get { return m_Model.EinstrahlungsAnpassungMax; }
            private set
            {
                m_Model.EinstrahlungsAnpassungMax = value;
                RaisePropertyChanged(() => EinstrahlungsAnpassungMax);
            }
        }

        /// <summary>
        /// Unlike the other numeric setters, it stores the value at once through the data service
        /// and publishes EinstrahlungAngepasstEvent with that value instead of
        /// GeneratorStandortChangedEvent.
        /// </summary>
        public string EinstrahlungsAnpassung
        {
            get { return m_Model != null ? m_Model.EinstrahlungsAnpassung.ToString("F0", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat) : string.Empty; }
            set
            {
                double val;
                if (!double.TryParse(value, System.Globalization.NumberStyles.Number, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out val)) return;
                if (Math.Abs(m_Model.EinstrahlungsAnpassung - val) > double.Epsilon)
                {
                    m_Model.EinstrahlungsAnpassung = val;
                    RaisePropertyChanged(() => EinstrahlungsAnpassung);
                    m_DataService.SpeichereEinstrahlungsAnpassung(val);
                    m_EventAggregator.GetEvent<EinstrahlungAngepasstEvent>().Publish(val);
                }

            }
        }

        /// <summary>
        /// The setter only notifies; CurrentChanged handlers are attached by the methods that
        /// create the view.
        /// </summary>
        public ICollectionView LandListe
        {
            get { return m_LandListe; }
            set
            {
                m_LandListe = value;
                RaisePropertyChanged(()=>LandListe);
            }
        }

        public ICollectionView OrtListe
        {
            get { return m_OrtListe; }
            set
            {
                m_OrtListe = value;
                RaisePropertyChanged(()=>OrtListe);
            }
        }

        public ICollectionView CosPhiListe
        {
            get { return m_CosPhiListe; }
            set
            {
                m_CosPhiListe = value;
                RaisePropertyChanged(()=>CosPhiListe);
            }
        }
        #endregion
    }
}
