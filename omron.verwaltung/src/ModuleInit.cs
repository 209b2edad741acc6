/*
 * Registers this module's services, models, view models and views with the Unity container when
 * Prism initializes it. Services are registered first and views second, so tests can register the
 * services alone without WPF. Along the way it sets the module's translation provider and gives
 * the container to the static holders used by the project data readers. Bundled XML databases are
 * copied into the user's application data folder only when the target file is missing.
 */
using System;
using System.IO;
using System.Reflection;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.antwort;
using omron.verwaltung.data;
using omron.verwaltung.models;
using omron.verwaltung.services;
using omron.verwaltung.viewmodels;
using omron.verwaltung.views;

namespace omron.verwaltung
{
    /// <summary>
    /// Modul "Verwaltung": Projekte, Standorte, eigene PV-Module, Menü, Sprache und Info.
    /// </summary>
    public class ModuleInit : IModule
    {
        /// <summary>
        /// All three are injected by Prism through the constructor and held for the module's
        /// lifetime.
        /// </summary>
        private readonly IUnityContainer m_Container;
        private readonly IRegionManager m_RegionManager;
        private readonly IEventAggregator m_EventAggregator;

        public ModuleInit(IUnityContainer p_Container, IRegionManager p_RegionManager, IEventAggregator p_EventAggregator)
        {
            m_Container = p_Container;
            m_RegionManager = p_RegionManager;
            m_EventAggregator = p_EventAggregator;
        }

        /// <summary>
        /// Initialisierungsmethode
        /// </summary>
        public void Initialize()
        {
            // Views are registered last; their region factories run later, when the regions are
            // created, and resolve through the registrations made here.
            RegistriereDienste();
            RegistriereAnsichten();
        }

        /// <summary>
        /// Datentypen, Modelle, Dienste und ViewModels; dazu die statischen Container und beim
        /// ersten Start die mitgelieferten Datenbanken unter %APPDATA%.
        /// </summary>
        internal void RegistriereDienste()
        {
            // Points the shared TranslationManager at this assembly's localization resources, so
            // translated keys come from localization.Resources.
            localization.TranslationManager.Instance.TranslationProvider = new localization.TranslationProvider("omron.verwaltung.localization.Resources", Assembly.GetExecutingAssembly());

            // Die XML-Leser der Projektdaten holen ihre Teile über diese statischen Container
            Container.InitContainer(m_Container);
            // These static holders let classes that are not built by the container still resolve
            // their parts from it.
            Teilgenerator.UnityContainer = m_Container;
            PvModuleList.UnityContainer = m_Container;

            // ContainerControlledLifetimeManager gives one shared instance per container.
            // Registrations without it get a new instance on every Resolve.
            m_Container.RegisterType<IAntwortHelperService, AntwortHelperService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IFileAccessService, FileAccessService>(new ContainerControlledLifetimeManager());

            // Projektdaten
            m_Container.RegisterType<IProjekt, Projekt>();
            m_Container.RegisterType<IProjektdaten, Projektdaten>();
            m_Container.RegisterType<IGenerator, Generator>();
            m_Container.RegisterType<IGeneratorStandort, GeneratorStandort>();
            m_Container.RegisterType<ITeilgenerator, Teilgenerator>();
            m_Container.RegisterType<IStandortFilter, StandortFilter>();

            // Standorte
            m_Container.RegisterType<IKategorieM, KategorieM>();
            m_Container.RegisterType<IStandortM, StandortM>();
            m_Container.RegisterType<IRohdatenM, RohdatenM>();
            m_Container.RegisterType<IKategorieVm, KategorieVm>();
            m_Container.RegisterType<IStandortVm, StandortVm>();

            // This must come after the IFileAccessService registration, because
            // InstalliereDatenbanken resolves that service.
            InstalliereDatenbanken();

            m_Container.RegisterType<IVerwaltungsService, VerwaltungsService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IStandortService, StandortService>(new ContainerControlledLifetimeManager());

            // Menü, Sprache, Info
            m_Container.RegisterType<IMenueM, MenueM>();
            m_Container.RegisterType<IMenueService, MenueService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IMenueVm, MenueVm>();
            m_Container.RegisterType<ICultureInfoVm, CultureInfoVm>();
            m_Container.RegisterType<IFlaggenVm, FlaggenVm>();
            m_Container.RegisterType<IAboutVm, AboutVm>();
            m_Container.RegisterType<IModalDialogService, ModalDialogService>(new ContainerControlledLifetimeManager());

            // Eigene PV-Module
            m_Container.RegisterType<IModulverwaltungM, ModulverwaltungM>();
            m_Container.RegisterType<IModulverwaltungService, ModulverwaltungService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IModulverwaltungVm, ModulverwaltungVm>();
            m_Container.RegisterType<IPvModulUebersichtM, PvModulUebersichtM>();
            m_Container.RegisterType<IPvModulUebersichtService, PvModulUebersichtService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IPvModulUebersichtVm, PvModulUebersichtVm>();
            m_Container.RegisterType<IPvModulBearbeitenVm, PvModulBearbeitenVm>();
        }

        /// <summary>
        /// Views, Regionen und Navigationsziele (braucht WPF).
        /// </summary>
        private void RegistriereAnsichten()
        {
            // Named object registrations let region navigation resolve these views by their string
            // names. Those names must match the navigation targets exactly.
            m_Container.RegisterType<object, PvModulUebersichtV>("PvModulUebersichtV");
            m_Container.RegisterType<object, PvModulBearbeitenV>("PvModulBearbeitenV");
            // The lambda is deferred, so the menu view is only resolved when the region asks for
            // its content.
            m_RegionManager.RegisterViewWithRegion(Regions.MenueRegion, () => m_Container.Resolve<MenueV>());
            m_RegionManager.RegisterViewWithRegion(Regions.FlaggenRegion, () => m_Container.Resolve<FlaggenV>());
        }

        /// <summary>
        /// Legt die mitgelieferten Datenbanken (Ordner "Daten" neben dem Modul) beim ersten Start unter
        /// %APPDATA% an; vorhandene (auch durch ein Update ersetzte) bleiben unberührt.
        /// </summary>
        private void InstalliereDatenbanken()
        {
            // The source folder is "Daten" beside the assembly file itself, not the working
            // directory.
            string quelle = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Daten");
            string appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            // The cast requires the registered implementation to be FileAccessService itself,
            // because Installiere is called on the concrete type.
            FileAccessService fileAccessService = (FileAccessService)m_Container.Resolve<IFileAccessService>();
            // Each row pairs a file name in the Daten folder with a target path, taken from
            // Properties.Resources and resolved under the application data folder.
            string[,] dateien =
            {
                { "Standorte.xml", Properties.Resources.StandortePfad },
                { "Wechselrichter.xml", Properties.Resources.WechselrichterDB },
                { "PvModule.xml", Properties.Resources.PvModulDB },
                { "EigenePvModule.xml", Properties.Resources.PfadEigenePvModulDB }
            };
            // GetLength(0) counts the rows, which is four here.
            for (int i = 0; i < dateien.GetLength(0); i++)
            {
                string datei = Path.Combine(quelle, dateien[i, 0]);
                // If a resource path is rooted, Path.Combine returns it unchanged and the
                // application data folder is ignored.
                string ziel = Path.Combine(appData, dateien[i, 1]);
                // A missing source skips the row. An existing target is kept, so a user's
                // EigenePvModule.xml survives a restart. Only when Daten contains PvModule.xml and
                // the target is absent does a copy happen.
                if (File.Exists(datei) && !File.Exists(ziel))
                {
                    fileAccessService.Installiere(datei, ziel);
                }
            }
        }
    }
}
