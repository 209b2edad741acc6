namespace omron.update
{
    using System.Reflection;
    using Microsoft.Practices.Prism.Modularity;
    using Microsoft.Practices.Unity;
    using contracts.models;
    using contracts.services;
    using contracts.viewmodels;
    using localization;
    using models;
    using services;
    using viewmodels;
    using views;

    /// <summary>
    /// Prism-Modul "Update": registriert Update- und Proxydienst, Modelle, ViewModels und die
    /// Navigationsziele "UpdateV" und "ProxyV" der UpdateMainRegion.
    /// </summary>
    public class ModuleInit : IModule
    {
        private readonly IUnityContainer m_Container;

        public ModuleInit(IUnityContainer p_Container)
        {
            m_Container = p_Container;
        }

        public void Initialize()
        {
            RegistriereDienste();
            m_Container.RegisterType<UpdateV>();
            m_Container.RegisterType<ProxyV>();
            m_Container.RegisterType<UpdateContainerV>();
            // Navigation (UpdateContainerVm) löst die Ansicht über ihren Namen auf.
            m_Container.RegisterType<object, UpdateV>("UpdateV");
            m_Container.RegisterType<object, ProxyV>("ProxyV");
        }

        /// <summary>
        /// Dienste, Modelle und ViewModels (ohne die Ansichten, die WPF brauchen).
        /// </summary>
        internal void RegistriereDienste()
        {
            TranslationManager.Instance.TranslationProvider = new TranslationProvider("omron.update.localization.Resources",
                                                                                      Assembly.GetExecutingAssembly());

            m_Container.RegisterType<IUpdateM, UpdateM>();
            m_Container.RegisterType<IProxyM, ProxyM>();
            // Ein Dienst für das ganze Programm: er hält die Proxyeinstellungen und den Updatestand.
            m_Container.RegisterType<IUpdateService, UpdateService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IUpdateVm, UpdateVm>();
            m_Container.RegisterType<IProxyVm, ProxyVm>();
            m_Container.RegisterType<IUpdateContainerVm, UpdateContainerVm>();
        }
    }
}
