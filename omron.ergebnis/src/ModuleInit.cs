/*
 * Registers the Ergebnis module with the Unity container and the Prism region manager. Initialize
 * first registers the non-visual types through the static RegistriereDienste, then the view
 * models, then builds one main-menu button and attaches the views to their regions. Objects are
 * built only when a region or a navigation resolves a view, and the container then injects the
 * registered view models, models and services. Only the two container-controlled services and the
 * menu button instance are shared; each other registered type gets a new instance per resolve.
 */
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Galnelio.WetterdatenSynthese;
using Galnelio.WetterdatenSynthese.Data;
using Galnelio.WetterdatenSynthese.Data.Haeufigkeiten;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;

namespace omron.ergebnis
{
    /// <summary>
    /// Modul "Ergebnis": Auslegung, Ertrag, Anlagensummen, Betriebsbereich, Diagramme und
    /// Nachverschaltung. Braucht die Dienste von omron.verwaltung (IVerwaltungsService,
    /// IStandortService, IAntwortHelperService) und omron.generator (IGeneratorOberflaecheService),
    /// sobald seine Ansichten erzeugt werden.
    /// </summary>
    public class ModuleInit : IModule
    {
        private readonly IUnityContainer m_Container;
        private readonly IRegionManager m_RegionManager;
        private readonly IEventAggregator m_EventAggregator;

        public ModuleInit(IUnityContainer p_Container, IRegionManager p_RegionManager, IEventAggregator p_EventAggregator)
        {
            m_Container = p_Container;
            m_RegionManager = p_RegionManager;
            m_EventAggregator = p_EventAggregator;
        }

        public void Initialize()
        {
            // Runs first so the translation provider, models and services exist before any view is
            // attached below, since a region that already exists can resolve its view as soon as
            // it is registered with it.
            RegistriereDienste(m_Container);

            // View models
            m_Container.RegisterType<contracts.viewmodels.IErgebnisOberflaecheVm, viewmodels.ErgebnisOberflaecheVm>();
            // With no lifetime manager, Unity builds a new view model on each resolve, so no two
            // views share one.
            m_Container.RegisterType<contracts.viewmodels.IErgebnisProjektVm, viewmodels.ErgebnisProjektVm>();
            m_Container.RegisterType<contracts.viewmodels.IErgebnisVerschaltungVm, viewmodels.ErgebnisVerschaltungVm>();
            m_Container.RegisterType<contracts.viewmodels.INachverschaltungVm, viewmodels.NachverschaltungVm>();
            m_Container.RegisterType<contracts.viewmodels.IDiagrammVm, viewmodels.DiagrammVm>();
            m_Container.RegisterType<contracts.viewmodels.IMpptVm, viewmodels.MpptVm>();
            m_Container.RegisterType<contracts.viewmodels.IMpptEingabeVm, viewmodels.MpptEingabeVm>();
            m_Container.RegisterType<contracts.viewmodels.IVerschaltungVm, viewmodels.VerschaltungVm>();

            // >>> Hauptmenue
            m_Container.RegisterType<omron.controls.HauptmenueButton>();
            // Created once here rather than resolved, so the region, the named registration and
            // any later lookup all refer to this same button.
            omron.controls.HauptmenueButton btn = new omron.controls.HauptmenueButton()
            {
                Key = "HauptmenueButtonText",
                ResourceManager = localization.Resources.ResourceManager,
                IsChecked = false,
                ButtonClick = new Microsoft.Practices.Prism.Commands.DelegateCommand(() =>
                {
                    // This name must match the name the view is registered under below, or
                    // navigation finds no view.
                    m_RegionManager.RequestNavigate(contracts.Regions.MainRegion, "ErgebnisOberflaecheV");
                }),
                Text = string.Empty
            };
            // ErgebnisOberflaecheVm resolves this instance by name to reset its caption on a language change.
            m_Container.RegisterInstance("ErgebnisButton", btn);
            // The factory runs when the main-menu region is populated; resolving by name returns
            // the instance registered above, not a new button from the unnamed registration.
            m_RegionManager.RegisterViewWithRegion(contracts.Regions.HauptMenueRegion, () => m_Container.Resolve<omron.controls.HauptmenueButton>("ErgebnisButton"));
            // <<<

            // >>> Ansichten
            // Navigation resolves its target as object by name.
            m_Container.RegisterType<object, views.ErgebnisOberflaecheV>("ErgebnisOberflaecheV");
            // The container builds each view and its dependencies only when the region is
            // populated, and each resolve yields a new view.
            m_RegionManager.RegisterViewWithRegion(contracts.Regions.ErgebnisProjektRegion, () => m_Container.Resolve<views.ErgebnisProjektV>());
            m_RegionManager.RegisterViewWithRegion(contracts.Regions.NachverschaltungsRegion, () => m_Container.Resolve<views.NachverschaltungV>());
            m_RegionManager.RegisterViewWithRegion(contracts.Regions.ErgebnisVerschaltungMpptRegion, () => m_Container.Resolve<views.ErgebnisVerschaltungV>());
            m_RegionManager.RegisterViewWithRegion(contracts.Regions.ErgebnisRegion, () => m_Container.Resolve<views.DiagrammV>());
            // <<<
        }

        /// <summary>
        /// Registers the non-visual types of the module: models, services (AuslegungsService and
        /// ErgebnisOberflaecheService hold state and weak event subscriptions, so they are single
        /// instances) and the weather-synthesis types the yield calculation resolves. The view
        /// models hold WPF types and are registered with the views in Initialize.
        /// </summary>
        public static void RegistriereDienste(IUnityContainer p_Container)
        {
            // Replaces the provider on the shared TranslationManager each time this runs; the base
            // name is the one Resources.ResourceManager uses, so both read the same resources.
            localization.TranslationManager.Instance.TranslationProvider =
                new localization.TranslationProvider("omron.ergebnis.localization.Resources", typeof(ModuleInit).Assembly);

            // Models
            p_Container.RegisterType<contracts.models.IErgebnisOberflaecheM, models.ErgebnisOberflaecheM>();
            // Models are transient: each resolve returns a new object, so no model state is shared
            // between resolvers.
            p_Container.RegisterType<contracts.models.IDiagrammM, models.DiagrammM>();
            p_Container.RegisterType<contracts.models.INachverschaltungM, models.NachverschaltungM>();
            p_Container.RegisterType<contracts.models.IErgebnisVerschaltungM, models.ErgebnisVerschaltungM>();
            p_Container.RegisterType<contracts.models.IErgebnisProjektM, models.ErgebnisProjektM>();
            p_Container.RegisterType<contracts.models.IErtragM, models.ErtragM>();
            p_Container.RegisterType<contracts.models.IVerschaltungM, models.VerschaltungM>();
            p_Container.RegisterType<contracts.models.IMpptEingabeM, models.MpptEingabeM>();
            p_Container.RegisterType<contracts.models.IMpptM, models.MpptM>();
            // The project XML keeps the yield through these two.
            p_Container.RegisterType<contracts.data.IErtrag, models.Ertrag>();
            p_Container.RegisterType<contracts.data.IVerschaltungsErtrag, models.VerschaltungsErtrag>();

            // Services
            p_Container.RegisterType<contracts.services.IErgebnisOberflaecheService, services.ErgebnisOberflaecheService>(new ContainerControlledLifetimeManager());
            // Each single-instance registration needs its own ContainerControlledLifetimeManager,
            // and the container then hands the same object to every resolver.
            p_Container.RegisterType<contracts.services.IAuslegungsService, services.AuslegungsService>(new ContainerControlledLifetimeManager());
            // No lifetime manager, so each resolver gets its own service instance.
            p_Container.RegisterType<contracts.services.IErgebnisProjektService, services.ErgebnisProjektService>();
            p_Container.RegisterType<contracts.services.IErgebnisVerschaltungService, services.ErgebnisVerschaltungService>();
            p_Container.RegisterType<contracts.services.INachverschaltungsService, services.NachverschaltungsService>();
            p_Container.RegisterType<contracts.services.IDiagrammService, services.DiagrammService>();

            // Weather synthesis (Galnelio.WetterdatenSynthese) for the irradiation of each roof
            p_Container.RegisterType<IWetterdatenSyntheseService, WetterdatenSyntheseService>();
            p_Container.RegisterType<IHaeufigkeitenRueckgabe, HaeufigkeitenRueckgabe>();
            p_Container.RegisterType<IHaeufigkeitenUebergabe, HaeufigkeitenUebergabe>();
            p_Container.RegisterType<IHaeufigkeitenParameter, HaeufigkeitenParameter>();
            p_Container.RegisterType<IRohdaten, Rohdaten>();
        }
    }
}
