/*
 * Wires the mitteilung module into a Prism and Unity host. When the module loader calls
 * Initialize, it installs a resource-backed translation provider and registers the module's
 * models, services, view models and views with the shared container. It then opens the help window
 * service and attaches the two main views to named regions. The container and region manager
 * arrive by constructor injection and are kept for that call.
 */
namespace omron.mitteilung
{

    using System.Reflection;
    using Microsoft.Practices.Prism.Modularity;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using contracts.localization;
    using contracts.models;
    using contracts.services;
    using contracts.viewmodels;
    using localization;
    using models;
    using services;
    using viewmodels;
    using views;

    public class ModuleInit : IModule
    {

        private readonly IUnityContainer m_Container;

        private readonly IRegionManager m_RegionManager;

        public ModuleInit(IUnityContainer p_Container,
                          IRegionManager p_RegionManager)
        {
            m_Container = p_Container;
            m_RegionManager = p_RegionManager;
        }

        /// <summary>
        /// The steps run in order. Translation is set up first, so views resolved later already get
        /// localized text. The registrations come before the Resolve of IHilfeFensterService,
        /// because resolving an unregistered interface fails.
        /// </summary>
        public void Initialize()
        {
            // Setup translation engine
            TranslationManager.Instance.TranslationProvider = new TranslationProvider("omron.mitteilung.localization.Resources",
                                                                                      Assembly.GetExecutingAssembly());
            
            m_Container.RegisterType<IHilfeM, HilfeM>();
            // ContainerControlledLifetimeManager makes each service one shared instance per
            // container. Registrations without a lifetime manager create a new instance on every
            // resolve.
            m_Container.RegisterType<IHilfeService, HilfeService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IHilfeVm, HilfeVm>();
            m_Container.RegisterType<IUebersichtM, UebersichtM>();
            m_Container.RegisterType<IUebersichtService, UebersichtService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IUebersichtVm, UebersichtVm>();
            m_Container.RegisterType<IGeneratorUebersichtVm, GeneratorUebersichtVm>();
            m_Container.RegisterType<IHilfeNachrichtVm, HilfeNachrichtVm>();
            m_Container.RegisterType<IExtendedHilfeNachrichtVm, ExtendedHilfeNachrichtVm>();
            m_Container.RegisterType<ISpacerHilfeNachrichtVm, SpacerHilfeNachrichtVm>();
            m_Container.RegisterType<IMultiHilfeNachrichtVm, MultiHilfeNachrichtVm>();
            m_Container.RegisterType<IHilfeFensterVm, HilfeFensterVm>();
            m_Container.RegisterType<HilfeFensterV>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IHilfeFensterService, HilfeFensterService>(new ContainerControlledLifetimeManager());
            // Resolving here builds the singleton eagerly, so everything it depends on must
            // already be registered above.
            var hilfeFensterService = m_Container.Resolve<IHilfeFensterService>();
            hilfeFensterService.InitWindow();
            // The lambdas run only when the region creates its view, so UebersichtV and HilfeV can
            // still be registered after these lines.
            m_RegionManager.RegisterViewWithRegion("UebersichtRegion", () => m_Container.Resolve<UebersichtV>());
            m_RegionManager.RegisterViewWithRegion("HilfeRegion", () => m_Container.Resolve<HilfeV>());
            m_Container.RegisterType<UebersichtV>();
            m_Container.RegisterType<HilfeV>();
        }
    }

}
