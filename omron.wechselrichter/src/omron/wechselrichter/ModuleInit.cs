/*
 * Registers the inverter module with Prism and Unity. Initialize first registers the models,
 * services and view models, then adds the main-menu button and the navigation target view. The
 * registrations are kept apart in the internal RegistriereDienste so the test assembly, allowed by
 * InternalsVisibleTo, can run them without WPF. The two services and the surface view model are
 * single instances per container; models and the other view models are created anew on each
 * resolve.
 */
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.wechselrichter.models;
using omron.wechselrichter.services;
using omron.wechselrichter.viewmodels;
using omron.wechselrichter.views;

namespace omron.wechselrichter
{
    /// <summary>
    /// Modul "Wechselrichter": die Wechselrichterseite mit Länderfreigabe, MPPT-Filter und Auswahl.
    /// </summary>
    public class ModuleInit : IModule
    {
        private readonly IUnityContainer m_Container;
        private readonly IRegionManager m_RegionManager;

        /// <summary>
        /// Prism resolves this constructor when loading the module and passes its container and
        /// region manager.
        /// </summary>
        public ModuleInit(IUnityContainer p_Container, IRegionManager p_RegionManager)
        {
            m_Container = p_Container;
            m_RegionManager = p_RegionManager;
        }

        public void Initialize()
        {
            RegistriereDienste();
            RegistriereAnsichten();
        }

        /// <summary>
        /// Modelle, Dienste und ViewModels (ohne WPF-Views).
        /// </summary>
        internal void RegistriereDienste()
        {
            m_Container.RegisterType<IWechselrichterM, WechselrichterM>();
            m_Container.RegisterType<IWechselrichterOberflaecheM, WechselrichterOberflaecheM>();
            // One instance per container, shared by everything that resolves it.
            m_Container.RegisterType<IWechselrichterService, WechselrichterService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IWechselrichterOberflaecheService, WechselrichterOberflaecheService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IWechselrichterVm, WechselrichterVm>();
            m_Container.RegisterType<IWechselrichterDatenblattVm, WechselrichterDatenblattVm>();
            m_Container.RegisterType<IWechselrichterFilterVm, WechselrichterFilterVm>();
            // Single instance, so every resolve of the surface view model gets the same object and
            // its state.
            m_Container.RegisterType<IWechselrichterOberflaecheVm, WechselrichterOberflaecheVm>(new ContainerControlledLifetimeManager());
        }

        /// <summary>
        /// Hauptmenü-Schaltfläche und Navigationsziel "WechselrichterOberflaecheV" (braucht WPF).
        /// </summary>
        private void RegistriereAnsichten()
        {
            // The button takes its text from the module's resources by Key; Text starts empty.
            omron.controls.HauptmenueButton btn = new omron.controls.HauptmenueButton()
            {
                Key = "HauptmenueButtonText",
                ResourceManager = localization.Resources.ResourceManager,
                ButtonClick = new Microsoft.Practices.Prism.Commands.DelegateCommand(() =>
                {
                    // The target name has to match the view registration below, or navigation
                    // finds no view.
                    m_RegionManager.RequestNavigate(Regions.MainRegion, "WechselrichterOberflaecheV");
                }),
                Text = string.Empty
            };
            m_Container.RegisterInstance("WechselrichterButton", btn);
            // The region asks the container for the named instance, so it always receives the
            // button created above.
            m_RegionManager.RegisterViewWithRegion(Regions.HauptMenueRegion, () => m_Container.Resolve<omron.controls.HauptmenueButton>("WechselrichterButton"));

            // Registered as object under a name, because Prism's navigation resolves the target
            // view by that string.
            m_Container.RegisterType<object, WechselrichterOberflaecheV>("WechselrichterOberflaecheV");
        }
    }
}
