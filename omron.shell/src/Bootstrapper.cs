using System;
using System.Collections.Generic;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.shell.data;
using omron.shell.services;
using omron.shell.viewmodels;

namespace omron.shell
{
    /// <summary>
    /// Der Start ohne Oberfläche: baut den Unity-Container mit den Prism-Diensten und initialisiert die
    /// Module in der Reihenfolge ihrer Abhängigkeiten. Die App legt dazwischen das Hauptfenster an.
    /// </summary>
    public class Bootstrapper
    {
        public Bootstrapper()
        {
            Container = new UnityContainer();
        }

        public IUnityContainer Container { get; private set; }

        /// <summary>
        /// Die Module in der Reihenfolge, in der sie initialisiert werden. Druck (omron.druck) zuerst: das Menü
        /// der Verwaltung (omron.verwaltung) braucht IDruckService, sobald es in seine Region kommt. Die Verwaltung
        /// registriert die Grunddienste; die Mitteilung (omron.mitteilung) braucht davon IAntwortHelperService und
        /// das Hauptfenster; der Generator (omron.generator) baut seine Ansichten sofort und braucht beide; das
        /// Ergebnis (omron.ergebnis) braucht den Generator; das Update (omron.update) zuletzt.
        /// </summary>
        public static IEnumerable<Type> Module
        {
            get
            {
                return new[]
                {
                    typeof(omron.druck.ModuleInit),
                    typeof(omron.verwaltung.ModuleInit),
                    typeof(omron.mitteilung.ModuleInit),
                    typeof(omron.generator.ModuleInit),
                    typeof(omron.wechselrichter.ModuleInit),
                    typeof(omron.ergebnis.ModuleInit),
                    typeof(omron.update.ModuleInit)
                };
            }
        }

        /// <summary>
        /// Registriert den Container selbst, Ereignisse, Regionen und Protokoll als Einzelstücke sowie
        /// die Dienste der Shell.
        /// </summary>
        public void ConfigureContainer()
        {
            Container.RegisterInstance<IUnityContainer>(Container);
            Container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            Container.RegisterType<IRegionManager, RegionManager>(new ContainerControlledLifetimeManager());
            Container.RegisterInstance<ILoggerFacade>(new TextLogger());

            Container.RegisterType<IKonfiguration, Konfiguration>();
            Container.RegisterType<IShellService, ShellService>(new ContainerControlledLifetimeManager());
            Container.RegisterType<IShellVm, ShellVm>(new ContainerControlledLifetimeManager());
        }

        /// <summary>
        /// Holt jedes Modul aus dem Container (Konstruktor mit Container, Regionen, Ereignissen) und
        /// initialisiert es.
        /// </summary>
        public void InitializeModules(IEnumerable<Type> p_Module)
        {
            foreach (Type modulTyp in p_Module)
            {
                IModule modul = (IModule)Container.Resolve(modulTyp);
                modul.Initialize();
            }
        }
    }
}
