/*
 * Hands out the module management model by resolving IModulverwaltungM from the Unity container on
 * each call; whether that yields a new or shared instance depends on the container registration.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.verwaltung.services
{
    /// <summary>
    /// Dienst der Modulverwaltung: liefert ihr Modell.
    /// </summary>
    public class ModulverwaltungService : IModulverwaltungService
    {
        private readonly IUnityContainer m_UnityContainer;

        public ModulverwaltungService(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
        }

        public IModulverwaltungM GetModel()
        {
            return m_UnityContainer.Resolve<IModulverwaltungM>();
        }
    }
}
