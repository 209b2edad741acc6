/*
 * Supplies diagram models by resolving IDiagrammM from the Unity container on each request;
 * whether calls share an instance depends on its registration.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.ergebnis.services
{
    public class DiagrammService : IDiagrammService
    {
        private readonly IUnityContainer m_UnityContainer;

        public DiagrammService(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
        }

        public IDiagrammM GetModel()
        {
            return m_UnityContainer.Resolve<IDiagrammM>();
        }
    }
}
