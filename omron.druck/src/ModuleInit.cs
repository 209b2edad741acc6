using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;
using omron.contracts.druck;
using omron.contracts.services;
using omron.druck.models;
using omron.druck.ranges;
using omron.druck.services;
using PrintEngine = omron.druck.engine.PrintEngine;

namespace omron.druck
{
    /// <summary>
    /// Modul "Druck": Druckdienst, Druckmaschine, Hauptbereich des Berichts und die Druckauswahl.
    /// </summary>
    public class ModuleInit : IModule
    {
        private readonly IUnityContainer m_Container;

        public ModuleInit(IUnityContainer p_Container)
        {
            m_Container = p_Container;
        }

        /// <summary>
        /// Initialisierungsmethode. Druckmaschine und Bereich entstehen je Druckauftrag neu, denn die
        /// Engine sammelt die Bereiche und der Bereich lädt die Projektdaten beim Erzeugen.
        /// </summary>
        public void Initialize()
        {
            m_Container.RegisterType<IDruckService, DruckService>(new ContainerControlledLifetimeManager());
            m_Container.RegisterType<IPrintEngine, PrintEngine>();
            m_Container.RegisterType<IPrintRangeMain, PrintRangeMain>();
            m_Container.RegisterType<IDruckKonfiguration, DruckKonfiguration>();
        }
    }
}
