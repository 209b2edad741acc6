/*
 * Provides the overview data model by resolving IUebersichtM from the Unity container given to the
 * constructor. All construction and lifetime of that model is left to the container.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.mitteilung.services
{
    internal class UebersichtService : IUebersichtService
    {
        // Backing Fields
        private readonly IUnityContainer m_UnityContainer = null;        
        
        // Dependency Injection
        public UebersichtService(IUnityContainer p_UnityContainer)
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
        public IUebersichtM GetModel()
        {
            // A new resolve happens on every call, so the registration decides whether repeated
            // calls return the same instance.
            return m_UnityContainer.Resolve<IUebersichtM>();
        }
    }
}
