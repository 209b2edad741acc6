/*
 * xUnit tests that drive the generator view models through a Unity container wired like a program
 * start, with a fresh temporary folder as configuration home. Each test calls Starte to register
 * Prism services, the verwaltung module's services and this module's, then writes and opens an
 * empty project file; a second Starte on the same folder with p_NeuesProjekt false reads back what
 * the first run saved. View models are steered by moving list cursors with Waehle and setting
 * string properties, and results are checked through the verwaltung service, published events, and
 * service subclasses that alter what a reloaded database returns.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Galnelio.Auslegung.Kombination;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.generator.events;
using omron.generator.viewmodels;
using Xunit;

namespace omron.generator.Tests
{
    public class GeneratorTests
    {
        /// <summary>
        /// Runs once before any test here; the handler answers only requests for the two
        /// presentation assemblies, returning this test assembly with its same-named types, and
        /// returns null for anything else so normal resolution is left as it was.
        /// </summary>
        static GeneratorTests()
        {
            // Mono hat kein PresentationCore/-Framework: die Typen, die die ViewModels laden, liefert diese Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) =>
                p_E.Name.StartsWith("PresentationCore,") || p_E.Name.StartsWith("PresentationFramework,") ? typeof(GeneratorTests).Assembly : null;
        }

        // Ein Programmstart mit leerem Projekt in einer Datei: Prism-Dienste, die Dienste der Verwaltung (omron.verwaltung) und dieses
        // Moduls, %APPDATA% in einem eigenen Ordner (die mitgelieferten Datenbanken werden dort angelegt).
        private static IUnityContainer Starte(string p_Ordner, bool p_NeuesProjekt)
        {
            // The two cultures differ on purpose: assertions expect coordinates shown with a comma
            // ("55,6800") while values are typed and read back with a point ("35.5"), so changing
            // either culture changes what those assertions see.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-GB");
            // Points the application-data folder into p_Ordner, so each test gets its own database
            // copies and a second Starte on the same folder sees the files of the first run.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", p_Ordner);
            var container = new UnityContainer();
            // Singleton lifetime: every Resolve returns one aggregator, so the tests'
            // subscriptions and the view models' publishes meet on the same instance.
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterInstance<IRegionManager>(new RegionManager(container));
            // Auslegung's members return null, do nothing or echo their argument, so no result in
            // these tests depends on a real Auslegung computation.
            container.RegisterType<IAuslegungsService, Auslegung>(new ContainerControlledLifetimeManager());
            container.RegisterType<IHilfeService, Hilfe>();
            // Das Hilfefenster (omron.mitteilung) ist WPF; der Generator merkt es sich nur.
            container.RegisterType<IHilfeFensterService>(new InjectionFactory(p_C => null));
            // Both modules register their services here, before the first Resolve of
            // IFileAccessService, IProjekt or IVerwaltungsService below, none of which the lines
            // above register.
            var verwaltung = new omron.verwaltung.ModuleInit(container, container.Resolve<IRegionManager>(), container.Resolve<IEventAggregator>());
            // RegistriereDienste is non-public on the verwaltung ModuleInit, so it is found by
            // reflection and invoked without arguments; renaming it breaks this at run time, not
            // at compile time.
            typeof(omron.verwaltung.ModuleInit).GetMethod("RegistriereDienste", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(verwaltung, null);
            new ModuleInit(container, container.Resolve<IRegionManager>(), container.Resolve<IEventAggregator>()).RegistriereDienste();

            // A new project is first written to halle.pvp from a freshly resolved IProjekt and
            // then opened like a user would; with p_NeuesProjekt false the file left by an earlier
            // run in the same folder is opened instead.
            string datei = Path.Combine(p_Ordner, "halle.pvp");
            if (p_NeuesProjekt)
                container.Resolve<IFileAccessService>().Serialize(container.Resolve<IProjekt>(), datei);
            container.Resolve<IVerwaltungsService>().OeffneProjekt(datei);
            return container;
        }

        private static string NeuerOrdner()
        {
            // The "N" format gives a GUID without hyphens, making the folder unique per call so
            // tests share no databases or project files.
            string ordner = Path.Combine(Path.GetTempPath(), "g013_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }

        private static void Waehle<T>(System.ComponentModel.ICollectionView p_Liste, Func<T, bool> p_Bedingung)
        {
            // Single throws unless exactly one item of type T matches, so a wrong id fails the
            // test right here, and Cast throws on an item that is not a T. Selection works by
            // moving the view's current item, which raises CurrentChanged when the position
            // differs.
            p_Liste.MoveCurrentTo(p_Liste.Cast<T>().Single(p_Bedingung));
        }

        // Ein Dach mit Hersteller, Modul, Anzahl oder Leistung, Neigung und Ausrichtung; ein Dünnschichtmodul
        // warnt; beim Verlassen geht das Dach ins Projekt und kommt beim Öffnen zurück.
        [Fact]
        public void DachImProjekt()
        {
            string ordner = NeuerOrdner();
            var container = Starte(ordner, true);
            // Every Warnmeldung published during the test is collected so the exact sequence can
            // be compared later.
            var warnungen = new List<Warnmeldung>();
            container.Resolve<IEventAggregator>().GetEvent<WarnungEvent>().Subscribe(p_W => warnungen.Add(p_W));
            var dach = container.Resolve<IGeneratorVm>();
            // Selecting the roof loads it; in a new project it starts as number 1 with maker HA.
            dach.Selected = true;
            Assert.Equal("1", dach.GeneratorNummer);
            Assert.Equal("HA", dach.ModulHersteller);

            Waehle<IHerstellerVm>(dach.HerstellerListe, p_H => p_H.Id == "HB");
            Waehle<IPvModulVm>(dach.ModulListe, p_M => p_M.ArtNr == "PV-B-CDTE-117");
            // Exactly one warning, ZelltypUnzulaessig, proves that choosing maker HB raised none
            // and choosing PV-B-CDTE-117 raised one.
            Assert.Equal(new[] { Warnmeldung.ZelltypUnzulaessig }, warnungen.ToArray());
            Waehle<IPvModulVm>(dach.ModulListe, p_M => p_M.ArtNr == "PV-B72M-370");
            dach.ModulAnzahl = "20";
            // Nennleistung is derived from the count: 20 modules giving "7.40" means 0.37 per
            // module, shown with two decimals.
            Assert.Equal("7.40", dach.Nennleistung);
            // Setting Nennleistung works back to a count: 5.6 / 0.37 ≈ 15.14 becomes 15, and the
            // unparsable "viel" that follows leaves that count unchanged.
            dach.Nennleistung = "5.6";
            dach.Nennleistung = "viel";
            Assert.Equal("15", dach.ModulAnzahl);
            dach.Neigung = "35.5";
            dach.Ausrichtung = "190";
            // The roof reaches the project only once Selected turns false, so saving before this
            // line would store the earlier state.
            dach.Selected = false;
            Assert.True(container.Resolve<IVerwaltungsService>().SpeichereProjekt());

            // A second container on the same folder opens the saved file, so the values checked
            // below come from disk and not from the first run's objects.
            var geoeffnet = Starte(ordner, false);
            var wieder = geoeffnet.Resolve<IGeneratorVm>();
            wieder.Selected = true;
            Assert.Equal(new[] { "HB", "PV-B72M-370", "15", "35.5", "190" }, new[] { wieder.ModulHersteller, wieder.ModulTyp, wieder.ModulAnzahl, wieder.Neigung, wieder.Ausrichtung });
            // Das Modul des Dachs behält seine Temperaturkoeffizienten
            Assert.True(geoeffnet.Resolve<IVerwaltungsService>().LadeTeilgenerator(1).Modul.TkLeerlaufspannungMvProK < 0);

            // Eine neu geladene Datenbank ohne Hersteller lässt die Herstellerliste leer
            geoeffnet.RegisterType<IGeneratorService, NeuGeladenOhneHersteller>(new ContainerControlledLifetimeManager());
            // Registering a different IGeneratorService after startup affects only later resolves,
            // so this view model gets the subclass; the reload event makes it ask for makers with
            // force, which the subclass answers with an empty list.
            var leer = geoeffnet.Resolve<IGeneratorVm>();
            geoeffnet.Resolve<IEventAggregator>().GetEvent<DatenbankNeugeladenEvent>().Publish(null);
            Assert.True(leer.HerstellerListe.IsEmpty);
        }

        // Standort, Land, cos phi, Grenzen, Schieflast, Temperaturen und Einstrahlungsanpassung gehen beim Verlassen
        // der Seite ins Projekt; Dänemark setzt das
        // minimale Leistungsverhältnis auf 25 % und "kp 100 L", ein anderes Land nimmt beides (und die Meldung) zurück.
        [Fact]
        public void GeneratorseiteUndDaenemark()
        {
            var container = Starte(NeuerOrdner(), true);
            var nachrichten = new List<string>();
            var ereignisse = container.Resolve<IEventAggregator>();
            // Each ClearUebersichtNachricht publish adds "-", so the list records how many clears
            // happened and in what order.
            ereignisse.GetEvent<ClearUebersichtNachricht>().Subscribe(p_N => nachrichten.Add("-"));
            int gespeichert = 0;
            // Counts SpeichereGeneratorEvent publishes; the test expects exactly 1 after one
            // navigation away.
            ereignisse.GetEvent<SpeichereGeneratorEvent>().Subscribe(p_O => gespeichert++);
            var seite = (GeneratorOberflaecheVm)container.Resolve<IGeneratorOberflaecheVm>();

            // Cleared after construction so only messages caused by the selections below are
            // counted.
            nachrichten.Clear();
            Waehle<IKategorieVm>(seite.LandListe, p_L => p_L.Id == "10131");
            Waehle<IStandortVm>(seite.OrtListe, p_O => p_O.Id == "501");
            // Choosing country 10131 and location 501 must not clear the overview message.
            Assert.Empty(nachrichten);
            // Lage und Jahreseinstrahlung des gewählten Orts (Kopenhagen), nicht die des vorigen
            Assert.Equal(new[] { "55,6800", "12,5700", "1006" }, new[] { seite.Breitengrad, seite.Laengengrad, seite.Einstrahlung });
            // Country 10131 turns on DenmarkKp100LOnly, makes it visible and sets
            // LeistungsverhaeltnisMin to 25 without any typing.
            Assert.True(seite.DenmarkKp100LOnly && seite.DenmarkKp100LOnlyVisible);
            Assert.Equal("25", seite.LeistungsverhaeltnisMin);
            // A valid value followed by an unparsable one: 0.95 is what gets stored, so bad input
            // is ignored rather than clearing the field.
            seite.CosPhi = "0.95";
            seite.CosPhi = "falsch";
            Waehle<ICosPhiArtVm>(seite.CosPhiListe, p_C => p_C.Art == CosPhiArt.Kapazitiv);
            seite.LeistungsverhaeltnisMax = "110.5";
            seite.ModultemperaturMin = "-15";
            seite.PhasenschieflastBeachten = true;
            seite.EinstrahlungsAnpassung = "50";
            // A null navigation context is enough to save the page into the project; this is the
            // single SpeichereGeneratorEvent the test expects.
            seite.OnNavigatedFrom(null);

            var dienst = container.Resolve<IGeneratorOberflaecheService>();
            IGeneratorStandort standort = dienst.LadeGeneratorStandort();
            // The two arrays pair up position by position: land, location, cos phi and its kind,
            // both limits, minimum temperature, the two flags, the adjustment, its maximum and the
            // save count.
            Assert.Equal(new object[] { "10131", "501", 0.95, CosPhiArt.Kapazitiv, 25.0, 110.5, -15.0, true, true, 50.0, 4024.0, 1 },
                         new object[] { dienst.LadeLand(), dienst.LadeStandort(), standort.CosPhi, standort.CosPhiArt, standort.LeistungsverhaeltnisMin,
                                        standort.LeistungsverhaeltnisMax, standort.ModultemperaturMin, standort.PhasenschieflastBeachten, standort.DenmarkKp100LOnly,
                                        standort.EinstrahlungsAnpassung, standort.EinstrahlungsAnpassungMax, gespeichert });

            // Switching to country 10004 must publish a clear as the latest message and reset the
            // flag and LeistungsverhaeltnisMin to 80.
            Waehle<IKategorieVm>(seite.LandListe, p_L => p_L.Id == "10004");
            Assert.Equal("-", nachrichten.Last());
            Assert.False(seite.DenmarkKp100LOnly);
            Assert.Equal("80", seite.LeistungsverhaeltnisMin);
        }

        // Eine neu geladene Datenbank gibt dem Dach das Modul, das die Liste zeigt: mit geänderten Daten, und
        // ein anderes, wenn das gewählte fehlt.
        [Fact]
        public void NeuGeladeneDatenbankGibtDemDachDasGezeigteModul()
        {
            var container = Starte(NeuerOrdner(), true);
            // Registered as a singleton before the view model is resolved, so the cast returns the
            // very instance the view model uses, and the test can change Tk and Fehlt on it.
            container.RegisterType<IGeneratorService, NeuGeladenMitGeaendertenModulen>(new ContainerControlledLifetimeManager());
            var dienst = (NeuGeladenMitGeaendertenModulen)container.Resolve<IGeneratorService>();
            var verwaltung = container.Resolve<IVerwaltungsService>();
            var dach = container.Resolve<IGeneratorVm>();
            dach.Selected = true;
            Waehle<IHerstellerVm>(dach.HerstellerListe, p_H => p_H.Id == "HB");
            Waehle<IPvModulVm>(dach.ModulListe, p_M => p_M.ArtNr == "PV-B72M-370");

            // With Tk set, every module returned after the reload carries -1.5; the project's roof
            // module must have that value after deselection, showing the roof takes the reloaded
            // module object.
            dienst.Tk = -1.5;
            container.Resolve<IEventAggregator>().GetEvent<DatenbankNeugeladenEvent>().Publish(null);
            dach.Selected = false;
            Assert.Equal(-1.5, verwaltung.LadeTeilgenerator(1).Modul.TkLeerlaufspannungMvProK);

            dach.Selected = true;
            // Removing PV-B72M-370 from the reloaded list makes the roof fall back to
            // PV-B-CDTE-117, and the list cursor, the stored article number and the module object
            // must all agree on it.
            dienst.Fehlt = "PV-B72M-370";
            container.Resolve<IEventAggregator>().GetEvent<DatenbankNeugeladenEvent>().Publish(null);
            dach.Selected = false;
            ITeilgenerator teil = verwaltung.LadeTeilgenerator(1);
            Assert.Equal(new[] { "PV-B-CDTE-117", "PV-B-CDTE-117", "PV-B-CDTE-117" },
                         new[] { ((IPvModulVm)dach.ModulListe.CurrentItem).ArtNr, teil.PvModulSolSArtNr, teil.Modul.ArtNr });
        }

        // Ohne gespeicherten Teilgenerator nimmt das Dach den ersten Hersteller und sein erstes Modul samt Daten,
        // auch wenn der erste Hersteller schon gewählt ist.
        [Fact]
        public void DachOhneTeilgeneratorNimmtErstenHerstellerUndModul()
        {
            var container = Starte(NeuerOrdner(), true);
            var dach = container.Resolve<IGeneratorVm>();
            // Selecting and leaving without any choice writes the defaults: maker HA and whichever
            // module the list shows as current.
            dach.Selected = true;
            dach.Selected = false;
            ITeilgenerator teil = container.Resolve<IVerwaltungsService>().LadeTeilgenerator(1);
            string gezeigt = ((IPvModulVm)dach.ModulListe.CurrentItem).ArtNr;
            // A null module yields null and fails the comparison, so the module object is checked
            // as well as the two strings.
            Assert.Equal(new[] { "HA", gezeigt, gezeigt }, new[] { teil.PvModulHersteller, teil.PvModulSolSArtNr, teil.Modul == null ? null : teil.Modul.ArtNr });
        }

        // Ein aus dem Projekt geladenes Dach meldet seine Anzahl, Neigung und Ausrichtung.
        [Fact]
        public void GeladenesDachMeldetAnzahlNeigungUndAusrichtung()
        {
            string ordner = NeuerOrdner();
            var container = Starte(ordner, true);
            var dach = container.Resolve<IGeneratorVm>();
            dach.Selected = true;
            Waehle<IHerstellerVm>(dach.HerstellerListe, p_H => p_H.Id == "HB");
            // Maker HB is chosen but no module is picked, so the roof keeps whichever module the
            // list makes current.
            dach.ModulAnzahl = "15";
            dach.Neigung = "35.5";
            dach.Ausrichtung = "190";
            dach.Selected = false;
            Assert.True(container.Resolve<IVerwaltungsService>().SpeichereProjekt());

            var geoeffnet = Starte(ordner, false);
            var gemeldet = new List<Tuple<int, int, string, double, double>>();
            geoeffnet.Resolve<IEventAggregator>().GetEvent<GeneratorChangedEvent>().Subscribe(p_T => gemeldet.Add(p_T));
            geoeffnet.Resolve<IGeneratorVm>().Selected = true;
            Tuple<int, int, string, double, double> zuletzt = gemeldet.Last();
            // The last GeneratorChangedEvent after selection must carry 1 in Item1 and the saved
            // count, tilt and orientation in Item2, Item4 and Item5; the string Item3 is not
            // compared.
            Assert.Equal(new object[] { 1, 15, 35.5, 190.0 }, new object[] { zuletzt.Item1, zuletzt.Item2, zuletzt.Item4, zuletzt.Item5 });
        }
    }

    public class PvModulTests
    {
        // Ein Modul in einer Liste liest nur sein eigenes Element (ein unbekanntes Element samt Inhalt wird
        // übersprungen), und der Wirkungsgrad in Prozent wird absolut gespeichert.
        [Fact]
        public void PvModul_XmlInListeUndWirkungsgrad()
        {
            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(List<omron.generator.models.PvModulM>));
            var text = new StringWriter();
            serializer.Serialize(text, new List<omron.generator.models.PvModulM> { new omron.generator.models.PvModulM { ArtNr = "1", TkLeerlaufspannungMvProK = -120 }, new omron.generator.models.PvModulM { ArtNr = "2" } });
            // Replace inserts an unknown Extra element, holding its own ArtNr, before every empty
            // Hersteller element; the Contains check makes sure at least one was inserted so the
            // test cannot pass vacuously.
            string xml = text.ToString().Replace("<Hersteller />", "<Extra><ArtNr>X</ArtNr></Extra><Hersteller />");
            Assert.Contains("<Extra>", xml);
            var gelesen = (List<omron.generator.models.PvModulM>)serializer.Deserialize(new StringReader(xml));
            // Only "1" and "2" come back: the ArtNr inside Extra neither overwrites a module's own
            // ArtNr nor adds a module.
            Assert.Equal(new[] { "1", "2" }, gelesen.Select(p_M => p_M.ArtNr));
            Assert.Equal(-120, gelesen[0].TkLeerlaufspannungMvProK);

            var container = new UnityContainer();
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterType<IPvModulM, omron.generator.models.PvModulM>();
            var modul = new PvModulVm(container, container.Resolve<IEventAggregator>());
            // Set here because this test does not go through Starte; the percentage text "19.5" is
            // read under en-GB.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-GB");
            modul.Wirkungsgrad = "19.5";
            // 19.5 percent is stored as the fraction 0.195, compared to six decimal places.
            Assert.Equal(0.195, modul.GetModel().Wirkungsgrad, 6);
        }
    }

    // Der Dienst des Moduls, dessen neu geladene Datenbank keinen Hersteller hat.
    class NeuGeladenOhneHersteller : omron.generator.services.GeneratorService, IGeneratorService
    {
        private readonly IAntwortHelperService m_Antwort;

        public NeuGeladenOhneHersteller(IUnityContainer p_C, IAntwortHelperService p_A, IVerwaltungsService p_V, IFileAccessService p_F, IEventAggregator p_E)
            : base(p_C, p_A, p_V, p_F, p_E)
        {
            m_Antwort = p_A;
        }

        /// <summary>
        /// new hides the base method, and because the class lists IGeneratorService again, calls
        /// through the interface reach this version. Only a forced request gets an empty maker list
        /// built through the answer helper with true as first argument; unforced requests go to the
        /// base.
        /// </summary>
        public new IAntwortObjekt<System.Collections.ObjectModel.ObservableCollection<IHerstellerM>> GetPvModulHersteller(bool p_Force = false)
        {
            return p_Force ? m_Antwort.GetAntwortObjekt(true, new System.Collections.ObjectModel.ObservableCollection<IHerstellerM>()) : base.GetPvModulHersteller(p_Force);
        }
    }

    // Der Dienst des Moduls, dessen neu geladene Datenbank die Module mit anderem Temperaturkoeffizienten oder ohne
    // ein Modul liefert.
    class NeuGeladenMitGeaendertenModulen : omron.generator.services.GeneratorService, IGeneratorService
    {
        /// <summary>
        /// Set by the test between reloads; the defaults 0 and null change nothing.
        /// </summary>
        public double Tk;
        public string Fehlt;

        public NeuGeladenMitGeaendertenModulen(IUnityContainer p_C, IAntwortHelperService p_A, IVerwaltungsService p_V, IFileAccessService p_F, IEventAggregator p_E)
            : base(p_C, p_A, p_V, p_F, p_E)
        {
        }

        public new IAntwortObjekt<System.Collections.ObjectModel.ObservableCollection<IPvModulM>> GetPvModulTypen(IHerstellerVm p_Hersteller)
        {
            var antwort = base.GetPvModulTypen(p_Hersteller);
            // ToList takes a copy, so removing from antwort.Daten inside the loop does not disturb
            // the enumeration; modules that stay are changed in place in the list the base
            // returned, and Tk 0 leaves their coefficients untouched.
            foreach (IPvModulM modul in antwort.Daten.ToList())
            {
                if (modul.ArtNr == Fehlt) antwort.Daten.Remove(modul);
                else if (Tk != 0) modul.TkLeerlaufspannungMvProK = Tk;
            }
            return antwort;
        }
    }

    // Stand-in für den Auslegungsdienst (omron.ergebnis): das Öffnen eines Projekts meldet ihm nur das Laden.
    public class Auslegung : IAuslegungsService
    {
        /// <summary>
        /// Each member does nothing or returns null, except VerschalteNach, which hands back its
        /// argument unchanged.
        /// </summary>
        public DataList StarteAuslegung() { return null; }
        public IVerschaltungM VerschalteNach(IVerschaltungM p_VerschaltungM) { return p_VerschaltungM; }
        public void SetLoading(bool p_Loading) { }
        public DataList GetKombination() { return null; }
        public void SetKombination(DataList p_Kombination) { }
        public void SetVerschaltungInKombination(IVerschaltungM p_VerschaltungM) { }
    }

    // Stand-in für den Hilfedienst (omron.mitteilung), den die Generatorseite nur entgegennimmt.
    public class Hilfe : IHilfeService
    {
        /// <summary>
        /// Returns null, so any code reading the help model in these tests gets null.
        /// </summary>
        public IHilfeM GetModel() { return null; }
    }
}
