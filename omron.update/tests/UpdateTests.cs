using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.update.services;
using Xunit;

namespace omron.update.Tests
{
    public class UpdateTests
    {
        static UpdateTests()
        {
            // Mono hat kein PresentationCore/-Framework: die Typen, die der Dialog lädt, liefert diese Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) =>
                p_E.Name.StartsWith("PresentationCore,") || p_E.Name.StartsWith("PresentationFramework,") ? typeof(UpdateTests).Assembly : null;
        }

        private const string C_DB = "Wechselrichter.xml.zipenc";

        // Ein Programmstart (Prism-Dienste, Verwaltung omron.verwaltung, dieses Modul) mit %APPDATA% in einem Temp-Ordner;
        // der Updateserver (Stand-in) dient seinen Ordner auf 127.0.0.1 und ist im Proxydialog eingestellt.
        private static void MitServer(Action<IUnityContainer, UpdateService, string, string> p_Test)
        {
            var root = Path.Combine(Path.GetTempPath(), "u1_" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "appdata"));
            var container = new UnityContainer();
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterInstance<IRegionManager>(new RegionManager(container));
            container.RegisterInstance<ILoggerFacade>(new TextLogger());
            var verwaltung = new omron.verwaltung.ModuleInit(container, container.Resolve<IRegionManager>(), container.Resolve<IEventAggregator>());
            typeof(omron.verwaltung.ModuleInit).GetMethod("RegistriereDienste", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(verwaltung, null);
            new ModuleInit(container).RegistriereDienste();
            var ordner = Path.Combine(root, "server");
            Directory.CreateDirectory(Path.Combine(ordner, "datenbanken"));
            File.WriteAllText(Path.Combine(ordner, "setup_version.txt"), "99.0");
            MessageBox.Titel.Clear();
            using (var server = new UpdateServer.Server(ordner))
            {
                var proxy = container.Resolve<IProxyVm>();
                proxy.UseProxy = true;
                proxy.ProxyHost = "127.0.0.1";
                proxy.ProxyPort = server.Port.ToString();
                proxy.OkCommand.Execute(null);
                var programm = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Omron", "PVsizingPro");
                p_Test(container, (UpdateService)container.Resolve<IUpdateService>(), ordner, programm);
            }
            Directory.Delete(root, true);
        }

        // Der Updatedialog öffnet (seine Prüfung braucht wininet.dll, ohne sie gilt: nicht verbunden); der Test fragt
        // den Server danach so, wie es der Dienst nach der Verbindungsprüfung tut. Gibt das ViewModel.
        private static IUpdateVm OeffneDialog(IUnityContainer p_Container, UpdateService p_Service)
        {
            var vm = p_Container.Resolve<IUpdateVm>();
            Assert.False(vm.CanUpdateDatenbank || vm.CanUpdateProgramm);
            p_Service.DatenbankupdatePruefen();
            p_Service.ProgrammupdatePruefen();
            Assert.True(vm.CanUpdateDatenbank && vm.CanUpdateProgramm);
            vm.UpdateDatenbank = true;
            vm.UpdateProgramm = true;
            return vm;
        }

        // OK im Dialog: wartet auf das Ende beider Downloads, gibt die fehlerhaften Dateien.
        private static List<string> Lade(IUnityContainer p_Container, IUpdateVm p_Vm)
        {
            var fertig = new CountdownEvent(2);
            var fehler = new List<string>();
            Action<Tuple<UpdateKategorie, bool, string, bool>> status = p =>
            {
                if (p.Item4) fehler.Add(p.Item3);
                if (!p.Item2 && p.Item3 == string.Empty) fertig.Signal();
            };
            p_Container.Resolve<IEventAggregator>().GetEvent<UpdateStatusChangeEvent>().Subscribe(status);
            p_Vm.OkCommand.Execute(null);
            Assert.True(fertig.Wait(30000));
            GC.KeepAlive(status);
            return fehler;
        }

        // Über den eingestellten Proxy (nur über ihn ist der Server erreichbar) findet der Dialog eine neuere
        // Wechselrichter-Datenbank (Zeile im md5sum-Format zählt nicht, Hash ohne Groß-/Kleinschreibung) und ein neueres
        // Programm; OK lädt beides, Schließen übernimmt die Datenbank und lädt die Datenbanken neu (das Setup wird hier
        // nicht installiert: der Haken ist wieder aus).
        [Fact]
        public void DatenbankUndProgrammUeberProxy()
        {
            MitServer((container, service, ordner, programm) =>
            {
                var verwaltung = container.Resolve<IVerwaltungsService>();
                var fileAccess = container.Resolve<IFileAccessService>();
                var liste = fileAccess.Deserialize<List<Galnelio.Artikel.Wechselrichter>>(Path.Combine(programm, "DB", C_DB)).Daten;
                Assert.True(liste.Count > 2);
                fileAccess.Serialize(liste.Take(2).ToList(), Path.Combine(ordner, "datenbanken", C_DB));
                var neu = File.ReadAllBytes(Path.Combine(ordner, "datenbanken", C_DB));
                var md5 = BitConverter.ToString(MD5.Create().ComputeHash(neu)).Replace("-", "");
                File.WriteAllText(Path.Combine(ordner, "datenbanken", "download.txt"), md5 + " " + C_DB + "\n" + md5 + "  Standorte.xml.zipenc\n");
                var setup = new byte[] { 5, 6 };
                File.WriteAllBytes(Path.Combine(ordner, "setup.exe"), setup);
                var neugeladen = 0;
                Action<object> geladen = p => neugeladen++;
                container.Resolve<IEventAggregator>().GetEvent<DatenbankNeugeladenEvent>().Subscribe(geladen);

                Assert.Equal("127.0.0.1", container.Resolve<IProxyVm>().ProxyHost);
                // Ein falscher Port im Dialog, dann Abbrechen: der Dienst behält den eingestellten
                var abgebrochen = container.Resolve<IProxyVm>();
                abgebrochen.ProxyPort = "1";
                abgebrochen.CancelCommand.Execute(null);
                var vm = OeffneDialog(container, service);
                Assert.Equal("99.0", vm.ProgrammVersionOnline);
                Assert.Equal("3", vm.DatenbankenInstalliert);
                Assert.Equal("1", vm.DatenbankenVerfuegbar);
                Assert.Empty(Lade(container, vm));
                Assert.Equal(setup, File.ReadAllBytes(Path.Combine(programm, "update", "setup.exe")));

                vm.UpdateProgramm = false;
                service.UpdateUebernehmen();
                Assert.Equal(neu, File.ReadAllBytes(Path.Combine(programm, "DB", C_DB)));
                Assert.Equal(2, verwaltung.GetWechselrichterDatenbank().Count);
                Assert.Equal(1, neugeladen);
                GC.KeepAlive(geladen);
            });
        }

        // Schließen ohne OK übernimmt keine Reste eines früheren Updates und bietet kein altes Setup an; antwortet der
        // Server mit einem Fehler, bleibt die installierte Datenbank, und kein Setup wird angeboten. Der Dialog fängt
        // danach jeweils neu an.
        [Fact]
        public void OhneOkUndServerfehler()
        {
            MitServer((container, service, ordner, programm) =>
            {
                File.WriteAllText(Path.Combine(ordner, "datenbanken", "download.txt"), "00112233445566778899aabbccddeeff " + C_DB + "\n");
                var alt = File.ReadAllBytes(Path.Combine(programm, "DB", C_DB));
                Directory.CreateDirectory(Path.Combine(programm, "update", "DB"));
                File.WriteAllBytes(Path.Combine(programm, "update", "DB", C_DB), new byte[] { 1, 2, 3 });
                File.WriteAllBytes(Path.Combine(programm, "update", "setup.exe"), new byte[] { 1 });

                OeffneDialog(container, service);
                service.UpdateUebernehmen();
                Assert.False(service.GetUpdateModel().UpdateProgramm);

                var vm = OeffneDialog(container, service);
                Assert.Equal(new[] { C_DB, "setup.exe" }, Lade(container, vm).OrderBy(p => p, StringComparer.Ordinal));
                service.UpdateUebernehmen();
                Assert.Equal(alt, File.ReadAllBytes(Path.Combine(programm, "DB", C_DB)));
                Assert.Empty(MessageBox.Titel);
                Assert.False(service.GetUpdateModel().UpdateDatenbank);
            });
        }
    }
}
