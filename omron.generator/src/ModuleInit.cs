/*
 * Wires the generator module into the Prism shell: Initialize points localization at this
 * assembly's resources and adds a main-menu button whose command navigates the main region. It
 * then registers models, services and view models through RegistriereDienste and puts three named
 * generator views into one region and the generator surface view into the main region. One Unity
 * container backs every step, so each registration must come before the Resolve calls that depend
 * on it. GeneratorInitEvent is published last, after all views and registrations exist.
 */
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Events;

namespace omron.generator
{
    /// <summary>
    /// Modul "Generator"
    /// </summary>
    public class ModuleInit : IModule
    {
        /// <summary>
        /// All three are injected once by the constructor and shared by Initialize and
        /// RegistriereDienste; the region lambdas below also resolve from this container later,
        /// when the regions create their views.
        /// </summary>
        private readonly IUnityContainer m_Container;
        private readonly IRegionManager m_RegionManager;
        private readonly IEventAggregator m_EventAggregator;

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="p_Container"></param>
        /// <param name="p_RegionManager"></param>
        /// <param name="p_EventAggregator"></param>
        public ModuleInit(
            IUnityContainer p_Container,
            IRegionManager p_RegionManager,
            IEventAggregator p_EventAggregator)
        {
            this.m_EventAggregator = p_EventAggregator;
            this.m_Container = p_Container;
            this.m_RegionManager = p_RegionManager;
        }

        /// <summary>
        /// Initialisierungsmethode
        /// </summary>
        public void Initialize()
        {
            // Runs first so that resource lookups made while the views below are built already use
            // this assembly's resource set.
            localization.TranslationManager.Instance.TranslationProvider = new localization.TranslationProvider("omron.generator.localization.Resources", System.Reflection.Assembly.GetExecutingAssembly());

            // >>> Hauptmenue

            m_Container.RegisterType<omron.controls.HauptmenueButton>();
            omron.controls.HauptmenueButton btn = new omron.controls.HauptmenueButton()
            {
                Key = "HauptmenueButtonText",
                ResourceManager = localization.Resources.ResourceManager,
                IsChecked = true,
                ButtonClick = new Microsoft.Practices.Prism.Commands.DelegateCommand(() =>
                {
                    // Navigation looks the view up by the name "GeneratorOberflaecheV", which
                    // matches the object-typed named registration made further down, so the two
                    // names must stay equal.
                    m_RegionManager.RequestNavigate("MainRegion", "GeneratorOberflaecheV");
                }),
                Text = string.Empty
            };

            // Stored as an instance, so the region lambda on the next line gets this same
            // configured button, with its command and checked state, rather than a freshly built
            // one.
            m_Container.RegisterInstance("GeneratorButton", btn);
            m_RegionManager.RegisterViewWithRegion("HauptMenueRegion", () => m_Container.Resolve<omron.controls.HauptmenueButton>("GeneratorButton"));

            // <<<

            RegistriereDienste();

            #region GeneratorVm

            // Each resolved view is kept under its own name; the region registrations below fetch
            // these stored objects by name and add them to GeneratorRegion in the order Eins,
            // Zwei, Drei.
            m_Container.RegisterInstance("GeneratorEins", m_Container.Resolve<omron.generator.views.GeneratorV>());
            m_Container.RegisterInstance("GeneratorZwei", m_Container.Resolve<omron.generator.views.GeneratorV>());
            m_Container.RegisterInstance("GeneratorDrei", m_Container.Resolve<omron.generator.views.GeneratorV>());

            m_RegionManager.RegisterViewWithRegion("GeneratorRegion", () => m_Container.Resolve<omron.generator.views.GeneratorV>("GeneratorEins"));
            m_RegionManager.RegisterViewWithRegion("GeneratorRegion", () => m_Container.Resolve<omron.generator.views.GeneratorV>("GeneratorZwei"));
            m_RegionManager.RegisterViewWithRegion("GeneratorRegion", () => m_Container.Resolve<omron.generator.views.GeneratorV>("GeneratorDrei"));
            #endregion

            #region GeneratorOberflaecheVm

            // Registering with the region shows the view when MainRegion is created; the named
            // registration under object on the next line lets navigation requests by that name
            // resolve it.
            m_RegionManager.RegisterViewWithRegion("MainRegion", () => m_Container.Resolve<views.GeneratorOberflaecheV>());
            m_Container.RegisterType<object, views.GeneratorOberflaecheV>("GeneratorOberflaecheV");

            #endregion

            // <<<

            // Ereignisse -> Hier weitere Ereignisse für den GeneratorInitEvents-Publisher + Abonnent

            IEventAggregator eventAggregator = m_Container.Resolve<IEventAggregator>();
            // The payload is null, so subscribers can use the event only as a signal, not to
            // receive data.
            eventAggregator.GetEvent<contracts.events.GeneratorInitEvent>().Publish(null);
        }

        /// <summary>
        /// Modelle, Dienste und ViewModels des Moduls (ohne WPF-Views); Initialize ruft es auf, bevor
        /// die Views gebaut werden.
        /// </summary>
        internal void RegistriereDienste()
        {
            // >>> ViewModels

            m_Container.RegisterType<contracts.viewmodels.ICosPhiArtVm, viewmodels.CosPhiArtVm>();

            // PvModul

            m_Container.RegisterType<contracts.models.IHerstellerM, models.HerstellerM>();
            m_Container.RegisterType<contracts.viewmodels.IHerstellerVm, viewmodels.HerstellerVm>();

            m_Container.RegisterType<contracts.models.IPvModulM, models.PvModulM>();
            m_Container.RegisterType<contracts.viewmodels.IPvModulVm, viewmodels.PvModulVm>();
            m_Container.RegisterType<contracts.viewmodels.IZelltypVm, viewmodels.ZelltypVm>();

            m_Container.RegisterType<contracts.models.IGeneratorM, models.GeneratorM>();
            // Only the two services get ContainerControlledLifetimeManager, which makes each a
            // single shared instance per container; the other mappings have no lifetime manager,
            // so each resolve builds a new object.
            m_Container.RegisterType<contracts.services.IGeneratorService, services.GeneratorService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<contracts.viewmodels.IGeneratorVm, viewmodels.GeneratorVm>();
            m_Container.RegisterType<contracts.models.IGeneratorOberflaecheM, models.GeneratorOberflaecheM>();
            m_Container.RegisterType<contracts.services.IGeneratorOberflaecheService, services.GeneratorOberflaecheService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<contracts.viewmodels.IGeneratorOberflaecheVm, viewmodels.GeneratorOberflaecheVm>();
            m_Container.RegisterType<contracts.localization.ITranslationManager, localization.TranslationManager>();
        }
    }
}
