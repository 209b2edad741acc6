using System;
using System.IO;
using System.Security.Cryptography;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.update.models;
using omron.update.services;
using Xunit;

namespace omron.update.Tests
{
    public class UpdateTests
    {
        private static readonly byte[] s_Datenbank = { 1, 2, 3, 4 };

        private static string Md5(byte[] p_Daten)
        {
            return BitConverter.ToString(MD5.Create().ComputeHash(p_Daten)).Replace("-", "").ToLower();
        }

        // Updateserver-Ordner und %APPDATA% in einem Temp-Ordner; der Dienst erreicht den Server über seine Proxyeinstellung.
        private static void MitServer(Action<UpdateService, EventAggregator, string, string> p_Test)
        {
            var root = Path.Combine(Path.GetTempPath(), "u1_" + Guid.NewGuid().ToString("N"));
            var xdg = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "appdata"));
            try
            {
                var programm = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Omron", "PVsizingPro");
                Directory.CreateDirectory(Path.Combine(programm, "DB"));
                var ordner = Path.Combine(root, "server");
                Directory.CreateDirectory(Path.Combine(ordner, "datenbanken"));
                File.WriteAllBytes(Path.Combine(ordner, "datenbanken", "standorte.xml.zipenc"), s_Datenbank);
                using (var server = new UpdateServer.Server(ordner))
                {
                    var container = new UnityContainer();
                    container.RegisterType<IUpdateM, UpdateM>();
                    container.RegisterType<IProxyM, ProxyM>();
                    var events = new EventAggregator();
                    var service = new UpdateService(container, events, new TextLogger());
                    service.SetProxyModel(new ProxyM { UseProxy = true, ProxyHost = "127.0.0.1", ProxyPort = server.Port });
                    p_Test(service, events, ordner, programm);
                }
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", xdg);
                Directory.Delete(root, true);
            }
        }

        // U1: prüfen, Programm und Datenbank laden, Datenbank übernehmen; danach ist nichts Neueres da.
        [Fact]
        public void U1_UpdateUeberProxy()
        {
            MitServer((service, events, ordner, programm) =>
            {
                File.WriteAllText(Path.Combine(ordner, "datenbanken", "download.txt"), Md5(s_Datenbank) + " standorte.xml.zipenc\n");
                File.WriteAllText(Path.Combine(ordner, "setup_version.txt"), "99.0.0.0");
                var setup = new byte[] { 5, 6 };
                File.WriteAllBytes(Path.Combine(ordner, "setup.exe"), setup);

                service.DatenbankupdateVerfuegbar();
                service.ProgrammupdateVerfuegbar();
                var model = service.GetUpdateModel();
                Assert.True(model.CanUpdateDatenbank);
                Assert.True(model.CanUpdateProgramm);
                Assert.Equal(new Version(99, 0, 0, 0), model.ProgrammVersionOnline);

                var fertig = new CountdownEvent(2);
                Action<Tuple<UpdateKategorie, bool, string, bool>> status = p =>
                {
                    if (!p.Item2 && p.Item3 == string.Empty) fertig.Signal();
                };
                events.GetEvent<UpdateStatusChangeEvent>().Subscribe(status);
                model.UpdateDatenbank = true;
                model.UpdateProgramm = true;
                service.StartUpdate();
                Assert.True(fertig.Wait(30000));
                Assert.Equal(setup, File.ReadAllBytes(Path.Combine(programm, "update", "setup.exe")));
                service.DatenbankenUebernehmen(Path.Combine(programm, "update", "DB"));
                Assert.Equal(s_Datenbank, File.ReadAllBytes(Path.Combine(programm, "DB", "standorte.xml.zipenc")));

                File.WriteAllText(Path.Combine(ordner, "setup_version.txt"), "1.0");
                service.DatenbankupdateVerfuegbar();
                service.ProgrammupdateVerfuegbar();
                Assert.False(model.CanUpdateDatenbank);
                Assert.False(model.CanUpdateProgramm);
                GC.KeepAlive(status);
            });
        }

        // Nur Zeilen "<md5> <Datei>" zählen (md5sum-Format mit zwei Leerzeichen nicht); der Hash wird ohne
        // Groß-/Kleinschreibung verglichen; fehlt die Versionsdatei beim Server, gibt es kein Programmupdate.
        [Fact]
        public void U1_DownloadListeUndFehlendeVersion()
        {
            MitServer((service, events, ordner, programm) =>
            {
                File.WriteAllBytes(Path.Combine(programm, "DB", "standorte.xml.zipenc"), s_Datenbank);
                File.WriteAllText(Path.Combine(ordner, "datenbanken", "download.txt"),
                                  Md5(s_Datenbank).ToUpper() + " standorte.xml.zipenc\n" + Md5(new byte[] { 9 }) + "  orte.xml.zipenc\n");
                service.DatenbankupdateVerfuegbar();
                service.ProgrammupdateVerfuegbar();
                var model = service.GetUpdateModel();
                Assert.False(model.CanUpdateDatenbank);
                Assert.Equal(1, model.DatenbankenVerfuegbar);
                Assert.Equal(1, model.DatenbankenInstalliert);
                Assert.False(model.CanUpdateProgramm);
            });
        }
    }
}
