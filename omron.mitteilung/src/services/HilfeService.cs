/*
 * Provides the help data model by resolving IHilfeM from the Unity container handed to the
 * constructor. The service builds no model itself, so the resource manager and help key fields
 * play no part in GetModel.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.mitteilung.services
{
    internal class HilfeService : IHilfeService
    {
        // Backing Fields
        private readonly IUnityContainer m_UnityContainer = null;

        // Ressource-Manager
        private System.Resources.ResourceManager m_ResourceManager = null;

        // CurrentHelpKey
        private string m_CurrentHelpKey = string.Empty;

        // Dependency Injection
        public HilfeService(IUnityContainer p_UnityContainer)
        {
            // Backing Fields
            m_UnityContainer = p_UnityContainer;
        }

        // --------------------------------------------------------------------
        /// <summary>
        /// Gibt das Daten - Model zurück.
        /// </summary>
        /// <returns>Das Daten - Model.</returns>
        // --------------------------------------------------------------------
        public IHilfeM GetModel()
        {
            // The model is resolved on every call, so whether callers share one instance or get a
            // new one each time is set by the container registration.
            return m_UnityContainer.Resolve<IHilfeM>();
        }
    }
}
