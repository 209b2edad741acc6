/*
 * Starts the shell's container without windows and checks its registrations, the window title and
 * the closing path. Starte builds a container for each start, initializing every module on its own
 * and accepting only failures that name PresentationFramework. Nachfrage is a proxy object
 * implementing IVerwaltungsService whose one accepted call returns a fixed answer.
 * Schliessen_UndKonfiguration saves settings from one container and loads them into a second one
 * through the configuration path.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.shell.services;
using omron.update.models;
using omron.update.services;
using Xunit;

namespace omron.shell.Tests
{
    public class ShellTests
    {
        // Der Start der App ohne Fenster, %APPDATA% in einem eigenen Ordner. Unter Mono fehlt
        // PresentationFramework: ein Modul kommt hier nur bis zu seinen Ansichten.
        private static IUnityContainer Starte()
        {
            // A new Guid per call gives each start an empty configuration folder, so nothing
            // carries over between tests or between the two starts of one test.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "s020_" + Guid.NewGuid().ToString("N")));
            var bootstrapper = new Bootstrapper();
            bootstrapper.ConfigureContainer();
            foreach (var modul in Bootstrapper.Module)
            {
                // Modules are initialized one at a time, so one module failing at its views does
                // not stop the rest from registering their services.
                var fehler = Record.Exception(() => bootstrapper.InitializeModules(new[] { modul }));
                // Any other exception fails the test; the message joins the module and the
                // exception text.
                Assert.True(fehler == null || fehler.Message.Contains("PresentationFramework"), modul + ": " + fehler);
            }
            return bootstrapper.Container;
        }

        // Ein IVerwaltungsService, dessen Nachfrage beim Schließen so antwortet wie angegeben.
        private class Nachfrage : RealProxy
        {
            private readonly bool m_Antwort;

            /// <summary>
            /// Passing the interface type makes GetTransparentProxy return an object castable to
            /// IVerwaltungsService.
            /// </summary>
            public Nachfrage(bool p_Antwort) : base(typeof(IVerwaltungsService))
            {
                m_Antwort = p_Antwort;
            }

            /// <summary>
            /// Every call on the transparent proxy lands here; only SpeichernNachfrage is expected,
            /// and the stored answer is returned as its result with no out arguments.
            /// </summary>
            public override IMessage Invoke(IMessage p_Nachricht)
            {
                var aufruf = (IMethodCallMessage)p_Nachricht;
                Assert.Equal("SpeichernNachfrage", aufruf.MethodName);
                return new ReturnMessage(m_Antwort, null, 0, aufruf.LogicalCallContext, aufruf);
            }
        }

        // Container mit den Prism-Diensten und den Diensten der Module; der Titel folgt dem Projektnamen.
        [Fact]
        public void Start()
        {
            var container = Starte();
            // Two resolves returning the same object show these services are single instances in
            // the container; the Standort and Menue services only need to resolve.
            Assert.Same(container.Resolve<IEventAggregator>(), container.Resolve<IEventAggregator>());
            Assert.Same(container.Resolve<IRegionManager>(), container.Resolve<IRegionManager>());
            Assert.IsType<TextLogger>(container.Resolve<ILoggerFacade>());
            Assert.Same(container.Resolve<IVerwaltungsService>(), container.Resolve<IVerwaltungsService>());
            Assert.NotNull(container.Resolve<IStandortService>());
            Assert.NotNull(container.Resolve<IMenueService>());
            Assert.Same(container.Resolve<IDruckService>(), container.Resolve<IDruckService>());

            var vm = container.Resolve<IShellVm>();
            var geaendert = new List<string>();
            vm.PropertyChanged += (s, e) => geaendert.Add(e.PropertyName);
            container.Resolve<IEventAggregator>().GetEvent<ProjektnameChangedEvent>().Publish("Halle 4.pvp");
            Assert.Equal("omron.shell - Halle 4.pvp", vm.WindowTitle);
            // Exactly one change notification, for WindowTitle, is expected per published name.
            Assert.Equal(new[] { "WindowTitle" }, geaendert);
            container.Resolve<IEventAggregator>().GetEvent<ProjektnameChangedEvent>().Publish(string.Empty);
            // An empty project name leaves the bare title, without separator.
            Assert.Equal("omron.shell", vm.WindowTitle);
        }

        // Schließen: Abbrechen in der Nachfrage hält das Fenster offen und speichert nichts; sonst
        // werden die Einstellungen (Sprache, Proxy des Updatedienstes, Filter) gespeichert und beim
        // nächsten Start wieder geladen.
        [Fact]
        public void Schliessen_UndKonfiguration()
        {
            var container = Starte();
            container.RegisterType<IUpdateM, UpdateM>();
            container.RegisterType<IProxyM, ProxyM>();
            // One UpdateService per container, so the proxy set below is the instance whose
            // settings the closing path saves.
            container.RegisterType<IUpdateService, UpdateService>(new ContainerControlledLifetimeManager());
            var shellService = (ShellService)container.Resolve<IShellService>();
            var vm = container.Resolve<IShellVm>();

            // With answer false, closing must set Cancel and write no configuration file.
            container.RegisterInstance((IVerwaltungsService)new Nachfrage(false).GetTransparentProxy());
            var schliessen = new CancelEventArgs();
            vm.ClosingCommand.Execute(schliessen);
            Assert.True(schliessen.Cancel);
            Assert.False(File.Exists(shellService.KonfigurationsPfad));

            // de-DE is set before saving and en-US before loading, so de-DE read back can only
            // come from the saved file.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            container.Resolve<IUpdateService>().SetProxyModel(new ProxyM { UseProxy = true, ProxyHost = "127.0.0.1", ProxyPort = 8080 });
            shellService.GetKonfiguration().WrFilterId = 3;
            container.RegisterInstance((IVerwaltungsService)new Nachfrage(true).GetTransparentProxy());
            schliessen = new CancelEventArgs();
            vm.ClosingCommand.Execute(schliessen);
            Assert.False(schliessen.Cancel);

            var neu = Starte();
            neu.RegisterType<IUpdateM, UpdateM>();
            neu.RegisterType<IProxyM, ProxyM>();
            neu.RegisterType<IUpdateService, UpdateService>(new ContainerControlledLifetimeManager());
            var geladen = (ShellService)neu.Resolve<IShellService>();
            // The second start has its own folder, so its path is pointed at the first start's
            // file before loading.
            geladen.KonfigurationsPfad = shellService.KonfigurationsPfad;
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US");
            CultureInfo gemeldet = null;
            // Captures the culture published while loading, checked next to the thread's UI
            // culture.
            neu.Resolve<IEventAggregator>().GetEvent<SpracheChangedEvent>().Subscribe(k => gemeldet = k);
            geladen.LoadKonfiguration(true);
            Assert.Equal("de-DE", Thread.CurrentThread.CurrentUICulture.Name);
            Assert.Equal("de-DE", gemeldet.Name);
            Assert.Equal(3, geladen.GetKonfiguration().WrFilterId);
            var proxy = neu.Resolve<IUpdateService>().GetProxyModel();
            Assert.True(proxy.UseProxy);
            Assert.Equal("127.0.0.1:8080", proxy.ProxyHost + ":" + proxy.ProxyPort);
        }
    }
}
