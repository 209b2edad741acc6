/*
 * Exercises the administration module's services end to end: each test builds a fresh Unity
 * container with Starte, points the app data folder at its own temp folder, and checks return
 * values, written project files and the Prism events it has subscribed to. Answers to the save
 * dialog and the message box are set through static fields (SaveFileDialog.Auswahl,
 * MessageBox.Antwort) before the call that shows them. They keep their values until changed, and
 * MessageBox.Titel collects every question asked, so tests clear it before counting. The static
 * constructor lets the test assembly supply the PresentationCore and PresentationFramework types.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using System.Windows;
using Galnelio.Auslegung.Kombination;
using Microsoft.Win32;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.generator.models;
using omron.verwaltung.data;
using omron.verwaltung.localization;
using omron.wechselrichter.models;
using Xunit;

namespace omron.verwaltung.Tests
{
    public class VerwaltungTests
    {
        /// <summary>
        /// Runs once before the class is first used. AssemblyResolve only fires when normal loading
        /// fails, and returning null for any other name leaves that failure as it is; the comma in
        /// the prefix matches any version, culture or key of the two assemblies.
        /// </summary>
        static VerwaltungTests()
        {
            // Mono hat kein PresentationCore/-Framework: MessageBox und Speichern-Dialog liefert diese Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) =>
                p_E.Name.StartsWith("PresentationCore,") || p_E.Name.StartsWith("PresentationFramework,") ? typeof(VerwaltungTests).Assembly : null;
        }

        // Ein Programmstart: Prism-Dienste, das PV-Modul-Modell (omron.generator) und die Registrierungen des Moduls,
        // %APPDATA% in einem eigenen Ordner (die mitgelieferten Datenbanken werden dort angelegt).
        private static IUnityContainer Starte(string p_AppData)
        {
            // Mono takes the ApplicationData folder from XDG_CONFIG_HOME; the variable is
            // process-wide, so the last Starte call decides the folder for every later lookup.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", p_AppData);
            var container = new UnityContainer();
            // One aggregator per container, so the services and the test's subscribers share the
            // same event objects; with a new aggregator per resolve, subscribers would never see
            // published events.
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterInstance<IRegionManager>(new RegionManager(container));
            container.RegisterType<IPvModulM, PvModulM>();
            container.RegisterType<IWechselrichterM, WechselrichterM>();
            // One Auslegung per container, so every consumer shares the Loading flag of a single
            // object.
            container.RegisterType<IAuslegungsService, Auslegung>(new ContainerControlledLifetimeManager());
            // Has to come after the registrations above, because the constructor resolves the
            // region manager and the aggregator; only the service registrations run here.
            new ModuleInit(container, container.Resolve<IRegionManager>(), container.Resolve<IEventAggregator>()).RegistriereDienste();
            return container;
        }

        private static string NeuerOrdner()
        {
            // The GUID in "N" format (32 hex digits) gives each test its own folder, so tests
            // share neither app data nor project files.
            string ordner = Path.Combine(Path.GetTempPath(), "v016_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }

        private static IPvModulM Modul(string p_ArtNr, string p_Name)
        {
            // Base module that validation accepts (ModulPruefungWeistLeereUndUngueltigeFelderAb);
            // tests change one field at a time to make it fail. Its values agree: 30 V × 8.33 A =
            // 249.9 W, about the 250 W given.
            return new PvModulM { ArtNr = p_ArtNr, Hersteller = "Eigen", Name = p_Name, MppLeistungW = 250, MppSpannungStcV = 30, MppStromStcA = 8.33,
                                  LeerlaufspannungStcV = 37.5, KurzschlussstromStcA = 8.9, TkLeerlaufspannungMvProK = -120, Hoehe = 1650, Breite = 990, Tiefe = 40, MaxSystemspannungV = 1000 };
        }

        // Ein Projekt über den Dienst: zwei Dächer, zwei Wechselrichter, Name, Standort und eine (leere) Auslegung,
        // dann "Speichern unter", der Dialog antwortet mit p_Datei.
        private static IVerwaltungsService SpeichereProjekt(IUnityContainer p_Container, string p_Datei)
        {
            var service = p_Container.Resolve<IVerwaltungsService>();
            service.SpeichereProjektnamen("Halle 4");
            service.SpeichereStandort("501");
            // Argument order as the tests read it back: roof number, producer, article, module
            // count (20 and 12), tilt (30 and 15). Roof 1 uses a catalog article; roof 2 uses a
            // module of its own that ProjektOeffnen expects to be turned into an own module.
            service.SpeicherTeilgenerator(1, "A", "PV-A60M-320", 20, 30, 180, Modul("PV-A60M-320", "A 320"));
            service.SpeicherTeilgenerator(2, "Eigen", "E-1", 12, 15, 90, Modul("E-1", "Eigen 250"));
            service.SpeichereWechselrichter(new List<IWechselrichterM> { new WechselrichterM { Name = "WR 1", Artikelnummer = "WR-1" }, new WechselrichterM { Name = "WR 2", Artikelnummer = "WR-2" } });
            service.SpeicherAuslegung(new Data());
            // Must be set before SpeichereProjektUnter: the dialog records the proposed name in
            // Vorschlag and answers with Auswahl as the chosen file.
            SaveFileDialog.Auswahl = p_Datei;
            Assert.True(service.SpeichereProjektUnter());
            return service;
        }

        private static List<string> Projektnamen(IUnityContainer p_Container)
        {
            var namen = new List<string>();
            // Prism's default subscription runs on the publisher thread and holds the target
            // weakly, so the caller must keep the returned list, which is filled by the time the
            // publishing call returns.
            p_Container.Resolve<IEventAggregator>().GetEvent<ProjektnameChangedEvent>().Subscribe(namen.Add);
            return namen;
        }

        // Ein neues Projekt fragt nach dem Speichern des geänderten; Abbrechen behält es, Nein verwirft es
        // (die Datei bleibt), das neue ist leer und meldet einen leeren Namen.
        [Fact]
        public void NeuesProjekt()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var container = Starte(ordner);
            var service = SpeichereProjekt(container, datei);
            // Changing the name after saving marks the project as changed, so the next
            // NeuesProjekt has to ask.
            service.SpeichereProjektnamen("Halle 5");
            // Subscribed only after saving, so the name published by "Speichern unter" is not
            // recorded.
            var namen = Projektnamen(container);
            // Clears questions left over from earlier calls, so only this test's questions are
            // counted.
            MessageBox.Titel.Clear();

            // Cancel must keep the changed project as it is and publish no name.
            MessageBox.Antwort = MessageBoxResult.Cancel;
            service.NeuesProjekt();
            Assert.Equal("Halle 5", service.LadeProjektnamen());
            Assert.Empty(namen);

            MessageBox.Antwort = MessageBoxResult.No;
            service.NeuesProjekt();
            // Two entries: the canceled call asked as well, one question per NeuesProjekt call.
            Assert.Equal(new[] { Resources.ProjektSpeichernTitel, Resources.ProjektSpeichernTitel }, MessageBox.Titel);
            Assert.Equal(new[] { string.Empty }, namen);
            Assert.Equal(string.Empty, service.LadeProjektnamen());
            // After a new project the site is "141", not the saved "501".
            Assert.Equal("141", service.LadeStandort());
            Assert.Empty(service.GetTeilgeneratoren());
            Assert.Empty(service.LadeWechselrichter());
            // The discarded project never reached the file, so it still holds the name saved
            // first.
            Assert.Contains("Halle 4", File.ReadAllText(datei));
        }

        // "Speichern unter" schlägt den Projektnamen vor, schreibt die gewählte Datei und meldet ihren Namen;
        // ein abgebrochener Dialog schreibt und meldet nichts.
        [Fact]
        public void SpeichernUnter()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var container = Starte(ordner);
            // Subscribed before saving, so the name published by "Speichern unter" is caught.
            var namen = Projektnamen(container);
            var service = SpeichereProjekt(container, datei);

            // Proposed file name is the project name plus ".pvp".
            Assert.Equal("Halle 4.pvp", SaveFileDialog.Vorschlag);
            // The event carries the file name without its folder, not the project name.
            Assert.Equal(new[] { "halle.pvp" }, namen);
            XElement projekt = XDocument.Load(datei).Descendants("Projekt").Last();
            Assert.Equal("Halle 4", projekt.Element("Projektdaten").Element("Projektname").Value);
            // Each roof is a Value element whose Key attribute is the roof number passed to
            // SpeicherTeilgenerator.
            Assert.Equal(new[] { "1", "2" }, projekt.Descendants("TeilGeneratorListe").Elements("Value").Select(p_V => (string)p_V.Attribute("Key")));
            // "15" is the tilt given for roof 2, the last Teilgenerator written.
            Assert.Equal("15", projekt.Descendants("Teilgenerator").Last().Element("Neigung").Value);
            Assert.Equal(2, projekt.Element("WechselrichterListe").Elements().Count());

            // A null choice cancels the dialog: the call returns false and publishes nothing more,
            // so the list still has one name.
            SaveFileDialog.Auswahl = null;
            Assert.False(service.SpeichereProjektUnter());
            Assert.Single(namen);
        }

        [Fact]
        public void ProjektOeffnen()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            // Saved in one container, opened in a second one on the same folder, as after a
            // restart of the program.
            SpeichereProjekt(Starte(ordner), datei);

            var container = Starte(ordner);
            var geaendert = new List<int>();
            // Records Item1 of each GeneratorChangedEvent payload; the assertion below expects it
            // to be the roof number.
            container.Resolve<IEventAggregator>().GetEvent<GeneratorChangedEvent>().Subscribe(p_T => geaendert.Add(p_T.Item1));
            var titel = new List<string>();
            container.Resolve<IEventAggregator>().GetEvent<ProjektnameChangedEvent>().Subscribe(titel.Add);
            var service = container.Resolve<IVerwaltungsService>();
            service.OeffneProjekt(datei);

            Assert.Equal("Halle 4", service.LadeProjektnamen());
            // Opening publishes the file name, not the project name.
            Assert.Equal(new[] { "halle.pvp" }, titel);
            Assert.Equal("501", service.LadeStandort());
            Assert.Equal(12, service.LadeTeilgenerator(2).Modulanzahl);
            Assert.Equal(new[] { "WR-1", "WR-2" }, service.LadeWechselrichter().Select(p_W => p_W.Artikelnummer));
            // Das Katalogmodul meldet sein Dach, das fremde Modul wird zum eigenen Modul 8000
            Assert.Equal(new[] { 1 }, geaendert);
            // Roof 2 was saved with article "E-1"; after opening, its module carries "8000" and
            // sits in the own-module list under its name "Eigen 250".
            Assert.Equal("8000", service.LadeTeilgenerator(2).Modul.ArtNr);
            Assert.Contains(service.GetBenutzerPvModulDatenbank().Daten, p_M => p_M.Name == "Eigen 250");
            // Loading must be false again once opening has ended.
            Assert.False(container.Resolve<Auslegung>().Loading);
            Assert.NotNull(service.LadeAuslegung());

            // A file with an element this version does not know, in the generator, its site and each roof, opens all the same
            string neuer = Path.Combine(ordner, "neuer.pvp");
            // String.Replace hits every occurrence, so each roof gets its own unknown element.
            // Opening runs in a task with a 30 second limit, so a reader that never gets past the
            // unknown element fails the test instead of stopping the run.
            File.WriteAllText(neuer, File.ReadAllText(datei).Replace("<GeneratorStandort>", "<Neu>1</Neu><GeneratorStandort><Neu>1</Neu>").Replace("<Teilgenerator>", "<Teilgenerator><Neu>1</Neu>"));
            var neu = Starte(ordner).Resolve<IVerwaltungsService>();
            Assert.True(System.Threading.Tasks.Task.Run(() => neu.OeffneProjekt(neuer)).Wait(TimeSpan.FromSeconds(30)), "no end");
            // 20 and 12 are the module counts passed in SpeichereProjekt for roofs 1 and 2.
            Assert.Equal(new object[] { "501", 20, 12 }, new object[] { neu.LadeStandort(), neu.LadeTeilgenerator(1).Modulanzahl, neu.LadeTeilgenerator(2).Modulanzahl });
        }

        // Die Nachfrage, wie das Schließen des Hauptfensters sie stellt (false hält es offen): ein gerade
        // gespeichertes Projekt fragt nicht, Abbrechen hält offen, Ja speichert in die Datei des Projekts; bei einem
        // nie gespeicherten Projekt hält ein abgebrochener Dialog "Speichern unter" offen.
        [Fact]
        public void NachfrageBeimBeenden()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var service = SpeichereProjekt(Starte(ordner), datei);
            MessageBox.Titel.Clear();
            MessageBox.Antwort = MessageBoxResult.Cancel;
            // A project just saved returns true without asking, even though the answer is set to
            // Cancel.
            Assert.True(service.SpeichernNachfrage());
            Assert.Empty(MessageBox.Titel);

            service.SpeichereProjektnamen("Halle 5");
            // After a change, Cancel returns false, which keeps the window open.
            Assert.False(service.SpeichernNachfrage());
            MessageBox.Antwort = MessageBoxResult.Yes;
            // Yes saves before returning true, so the file now holds the changed name.
            Assert.True(service.SpeichernNachfrage());
            Assert.Contains("Halle 5", File.ReadAllText(datei));

            SaveFileDialog.Auswahl = null;
            // A fresh container with an empty folder holds a project never saved; the static
            // answer is still Yes, so it asks, saving goes through "Speichern unter", and the
            // canceled dialog returns false.
            Assert.False(Starte(NeuerOrdner()).Resolve<IVerwaltungsService>().SpeichernNachfrage());
            // Three questions: the one canceled, the one answered Yes and the one for the
            // never-saved project; the first call above asked none.
            Assert.Equal(3, MessageBox.Titel.Count);
        }

        [Fact]
        public void StandortMitWetterdaten()
        {
            var standorte = Starte(NeuerOrdner()).Resolve<IStandortService>();

            var laender = standorte.GetLaender().Daten;
            // Names maps a culture tag to the name in that language.
            Assert.Contains(laender, p_L => p_L.Names["de-DE"] == "Deutschland");
            var italien = laender.Single(p_L => p_L.Names["en-GB"] == "Italy");
            // Die Standorte eines Landes schließen seine Regionen ein
            var orte = standorte.GetStandorte(new StandortFilter { KategorieId = italien.Id }).Daten;
            Assert.Equal(new[] { "Milan", "Rome", "Palermo" }, orte.Select(p_S => p_S.Names["en-GB"]));
            var mailand = standorte.GetStandortById(orte[0].Id).Daten;
            // GetLandByKategorieId leads from the site's category back to the country whose Id was
            // used as filter.
            Assert.Equal(italien.Id, standorte.GetLandByKategorieId(mailand.KategorieId).Daten.Id);
            var wetter = standorte.GetRohdaten(mailand.RohdatenId).Daten;
            // Twelve irradiation values; Temperaturen is zero-based, so index 7 is the eighth
            // entry.
            Assert.Equal(12, wetter.Einstrahlungen.Count);
            Assert.Equal(24, wetter.Temperaturen[7]);
            // An unknown id is reported through Erfolgreich = false.
            Assert.False(standorte.GetStandortById("nicht da").Erfolgreich);
        }

        [Fact]
        public void EigenePvModule()
        {
            string ordner = NeuerOrdner();
            var container = Starte(ordner);
            var uebersicht = container.Resolve<IPvModulUebersichtService>();
            var module = uebersicht.GetModel().Module;
            int anfang = module.Count;
            int gemeldet = 0;
            container.Resolve<IEventAggregator>().GetEvent<DatenbankNeugeladenEvent>().Subscribe(p_O => gemeldet++);

            // Both calls use article "8001", so the second replaces the first: the list grows by
            // one, and each call publishes one reload, giving 2.
            uebersicht.SetBearbeitetesModel(Modul("8001", "Neu 250"), true);
            var bearbeitet = Modul("8001", "Neu 260");
            bearbeitet.MppLeistungW = 260;
            uebersicht.SetBearbeitetesModel(bearbeitet, true);
            Assert.Equal(anfang + 1, module.Count);
            Assert.Equal(2, gemeldet);

            // Eine neue Sitzung liest die gespeicherte Liste
            var gespeichert = Starte(ordner).Resolve<IVerwaltungsService>().GetBenutzerPvModulDatenbank(true).Daten;
            Assert.Equal(260, gespeichert.Single(p_M => p_M.ArtNr == "8001").MppLeistungW);

            // Removing from the model's own collection is enough for the next session to no longer
            // find "8001"; no save call follows.
            module.Remove(module.Single(p_M => p_M.ArtNr == "8001"));
            Assert.DoesNotContain(Starte(ordner).Resolve<IVerwaltungsService>().GetBenutzerPvModulDatenbank(true).Daten, p_M => p_M.ArtNr == "8001");
        }

        [Fact]
        public void ModulPruefungWeistLeereUndUngueltigeFelderAb()
        {
            var uebersicht = Starte(NeuerOrdner()).Resolve<IPvModulUebersichtService>();
            // Base module passes; each case below breaks exactly one field.
            Assert.True(uebersicht.UeberpruefeEigenesModul(Modul("8001", "Gut")));
            var ohneHersteller = Modul("8001", "Ohne");
            ohneHersteller.Hersteller = string.Empty;
            Assert.False(uebersicht.UeberpruefeEigenesModul(ohneHersteller));
            var ohneBreite = Modul("8001", "Ohne");
            ohneBreite.Breite = 0;
            Assert.False(uebersicht.UeberpruefeEigenesModul(ohneBreite));
            var positiverTk = Modul("8001", "TK");
            positiverTk.TkLeerlaufspannungMvProK = 50;
            // Any other field left as in the base module, a positive voltage temperature
            // coefficient alone makes the check fail.
            Assert.False(uebersicht.UeberpruefeEigenesModul(positiverTk));
        }

        [Fact]
        public void Sprachwechsel()
        {
            var container = Starte(NeuerOrdner());
            var menue = container.Resolve<IMenueService>();
            var sprachen = menue.GetCultures();
            // Exactly two languages, German first, which the indexes 0 and 1 below depend on.
            Assert.Equal(new[] { "de-DE", "en-GB" }, sprachen.Select(p_C => p_C.IetfLanguageTag));
            // Flag path is relative and uses backslashes, whatever the platform.
            Assert.Equal(@"..\resources\en-GB.png", menue.GetCultureVm(sprachen[1]).Flag);

            var titel = new TranslationData("ProjektSpeichernTitel");
            int geaendert = 0;
            titel.PropertyChanged += (p_S, p_E) => geaendert++;
            // Each switch of CurrentCulture has to raise PropertyChanged on the text once, giving
            // the count of 2 below.
            TranslationManager.Instance.CurrentCulture = sprachen[0];
            Assert.Equal("Projekt speichern", titel.Value);
            TranslationManager.Instance.CurrentCulture = sprachen[1];
            Assert.Equal("Save project", titel.Value);
            Assert.Equal(2, geaendert);
        }

        [Fact]
        public void InfoVersionUndNutzungsbedingungen()
        {
            var info = Starte(NeuerOrdner()).Resolve<IAboutVm>();
            Assert.Equal(Assembly.GetEntryAssembly().GetName().Version.ToString(), info.Version);

            string ordner = Path.GetDirectoryName(typeof(ModuleInit).Assembly.Location);
            // NutzungsbedingungPfad is a format string that takes the language code ("de", "en")
            // and is resolved against the folder of the module's assembly.
            string deutsch = File.ReadAllText(Path.Combine(ordner, string.Format(Properties.Resources.NutzungsbedingungPfad, "de")));
            string englisch = File.ReadAllText(Path.Combine(ordner, string.Format(Properties.Resources.NutzungsbedingungPfad, "en")));
            Assert.Contains("Nutzungsbedingungen", deutsch);
            Assert.Contains("Terms of use", englisch);
        }

        // Fehlerpfade: ein misslungenes Öffnen lässt Projekt und Dateinamen stehen, und ein misslungenes
        // Speichern meldet false.
        [Fact]
        public void Fehler_OeffnenUndSpeichern()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var service = SpeichereProjekt(Starte(ordner), datei);
            string kaputt = Path.Combine(ordner, "kaputt.pvp");
            // Cut-off XML that cannot be loaded.
            File.WriteAllText(kaputt, "<Projekt><Projektdaten>");

            // Failed opening must leave the current project and its file name unchanged.
            service.OeffneProjekt(kaputt);
            Assert.Equal("Halle 4", service.LadeProjektnamen());
            service.SpeichereProjektnamen("Halle 5");
            // Saving therefore still goes to halle.pvp and leaves the broken file as it was.
            Assert.True(service.SpeichereProjekt());
            Assert.Equal("<Projekt><Projektdaten>", File.ReadAllText(kaputt));
            Assert.Contains("Halle 5", File.ReadAllText(datei));

            File.Delete(datei);
            // A folder under the file's name makes writing fail, which SpeichereProjekt has to
            // report as false.
            Directory.CreateDirectory(datei);
            Assert.False(service.SpeichereProjekt());
        }

        // Beim Öffnen behält ein Dach mit einem eigenen Modul dessen Nummer, ein fremdes Modul wird unter seiner neuen
        // Nummer gefunden, und kein Modul kommt doppelt in die eigenen Module, auch nicht beim Öffnen des danach
        // gespeicherten Projekts.
        [Fact]
        public void ProjektOeffnen_EigeneModuleNichtDoppelt()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var gespeichert = SpeichereProjekt(Starte(ordner), datei);
            // The own-module list holds "8001", and roof 3 uses that module, so the number is
            // already taken when roof 2's own module "E-1" is converted.
            gespeichert.SpeichereBenutzerPvModulDatenbank(new List<IPvModulM> { Modul("8001", "Eigen 260") });
            gespeichert.SpeicherTeilgenerator(3, "Eigen", "8001", 10, 20, 180, Modul("8001", "Eigen 260"));
            Assert.True(gespeichert.SpeichereProjekt());

            var service = Starte(ordner).Resolve<IVerwaltungsService>();
            // The second pass opens the file saved by the first, so conversions must not pile up
            // over repeated open and save.
            for (int i = 0; i < 2; i++)
            {
                service.OeffneProjekt(datei);
                // Roof 2 is expected under "8002" here, where in ProjektOeffnen, with "8001" not
                // in use, it got "8000"; roof 3 keeps "8001".
                Assert.Equal(new[] { "8002", "8001" }, new[] { service.LadeTeilgenerator(2).PvModulSolSArtNr, service.LadeTeilgenerator(3).Modul.ArtNr });
                Assert.NotNull(service.GetAuslegungsPvModul(2));
                // Exactly one entry per module, in this order, after each pass.
                Assert.Equal(new[] { "8001", "8002" }, service.GetBenutzerPvModulDatenbank(true).Daten.Select(p_M => p_M.ArtNr));
                Assert.True(service.SpeichereProjekt());
            }
        }

        // Ein Zahlenfeld, dessen gebundene Eigenschaft noch null ist, gilt als ungültig und meldet den Fehlertext.
        [Fact]
        public void ZahlenfeldOhneWertIstUngueltig()
        {
            var regel = new omron.verwaltung.validation.LimitedNumberAttribute { MinValue = 0, ErrorKey = "FehlerZahl" };
            // Bound to ArtNr of a new PvModulM, which starts as null.
            var feld = new System.Windows.Data.BindingExpression { DataItem = new PvModulM(), ParentBinding = new System.Windows.Data.Binding { Path = new PropertyPath { Path = "ArtNr" } } };
            string meldung;
            // A null bound value fails and yields the text behind ErrorKey.
            Assert.False(regel.Validate(feld, out meldung));
            Assert.Equal(Resources.FehlerZahl, meldung);
            // A null value fails as well.
            Assert.False(regel.Validate(null, out meldung));
            // A numeric string above MinValue passes.
            Assert.True(regel.Validate("12", out meldung));
        }
    }

    // Stand-in fuer den Auslegungsdienst (omron.ergebnis): merkt sich nur das Laden.
    public class Auslegung : IAuslegungsService
    {
        /// <summary>
        /// Set only through SetLoading; ProjektOeffnen reads it after opening.
        /// </summary>
        public bool Loading { get; private set; }
        /// <summary>
        /// The remaining members return null, return their input or do nothing; the tests read only
        /// Loading.
        /// </summary>
        public DataList StarteAuslegung() { return null; }
        public IVerschaltungM VerschalteNach(IVerschaltungM p_VerschaltungM) { return p_VerschaltungM; }
        public void SetLoading(bool p_Loading) { Loading = p_Loading; }
        public DataList GetKombination() { return null; }
        public void SetKombination(DataList p_Kombination) { }
        public void SetVerschaltungInKombination(IVerschaltungM p_VerschaltungM) { }
    }
}
