/*
 * Integration tests that build the container from several modules' registrations, enter a two-roof
 * project and drive design, yield calculation, rewiring and saving through the resolved services
 * and Prism events. Starte, NeuerOrdner, Projekt and Auslegen are shared steps and run in that
 * order: a fresh folder, the container, the project data, then the design whose result the yield
 * and summary services read. Each test has its own folder and container, so no state passes
 * between tests; the reopening test reuses one folder on purpose to read back what it saved.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Galnelio.Auslegung;
using Galnelio.Auslegung.Kombination;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using PresentationCore.Mono;
using Xunit;

namespace omron.ergebnis.Tests
{
    public class ErgebnisTests
    {
        /// <summary>
        /// The handler is added once per AppDomain, before any test loads a type from that
        /// assembly; every other assembly name gets null, which leaves resolution to the runtime.
        /// </summary>
        static ErgebnisTests()
        {
            // Mono hat kein PresentationFramework: das Fenster, das DiagrammVm hält, steht unten in dieser Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) => p_E.Name.StartsWith("PresentationFramework,") ? typeof(ErgebnisTests).Assembly : null;
        }

        // Ein Programmstart wie im Bootstrapper (omron.shell): seine Prism-Dienste, dann die Module in seiner Reihenfolge, von
        // Verwaltung (omron.verwaltung), Generator (omron.generator), Wechselrichter (omron.wechselrichter) und Ergebnis (omron.ergebnis) die Dienste ohne die Ansichten
        // (WPF läuft unter Mono nicht); %APPDATA% in einem eigenen Ordner.
        public static IUnityContainer Starte(string p_Ordner)
        {
            WpfErsatz.Installieren();
            // Under Mono the per-user application data folder follows XDG_CONFIG_HOME, so whatever
            // the services keep there lands in the test's own folder.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", p_Ordner);
            var start = new omron.shell.Bootstrapper();
            start.ConfigureContainer();
            // The print module goes through its regular initialization; the other three only get
            // their services, since the generator's Initialize, for one, also builds views and
            // region entries.
            start.InitializeModules(new[] { typeof(omron.druck.ModuleInit) });
            foreach (Type modul in new[] { typeof(omron.verwaltung.ModuleInit), typeof(omron.generator.ModuleInit), typeof(omron.wechselrichter.ModuleInit) })
                modul.GetMethod("RegistriereDienste", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(start.Container.Resolve(modul), null);
            // The result module's registration is a static method taking the container and is
            // called last, after the three other modules.
            ModuleInit.RegistriereDienste(start.Container);
            return start.Container;
        }

        public static string NeuerOrdner()
        {
            // The "N" format gives 32 hex digits without hyphens, so each call yields a distinct
            // folder and tests running in parallel never share files.
            string ordner = Path.Combine(Path.GetTempPath(), "e012_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }

        // Das Projekt: Frankfurt (Deutschland), Dach 1 mit 20 x 320 W nach Süden (180°), Dach 2 mit 20 x 270 W
        // nach Südwesten, die Module aus dem Katalog (omron.generator); auf der Wechselrichterseite (omron.wechselrichter) ein Wechselrichter mit
        // einem und einer mit zwei MPP-Trackern gewählt.
        public static IVerwaltungsService Projekt(IUnityContainer p_Container, int p_ModuleDach1 = 20, int p_ModuleDach2 = 20)
        {
            var service = p_Container.Resolve<IVerwaltungsService>();
            var katalog = p_Container.Resolve<IGeneratorService>();
            service.SpeichereLand("10004");
            // The first argument is the same value the inverter list is queried with below.
            service.SpeicherGeneratorStandort("141", false, -10, 70, 4.6, CosPhiArt.Induktiv, 1.0, 80, 120, false, -10, 10, 0);
            // Roof numbers 1 and 2 are the keys later read back by
            // getAnzahlPVModuleAnInternerVerschaltung and getDachVonMPPT; the two angle pairs
            // 30/180 and 20/225 reappear in the events below, so both describe the same roofs.
            service.SpeicherTeilgenerator(1, "HA", "PV-A60M-320", p_ModuleDach1, 30, 180, katalog.GetPvModul("PV-A60M-320").Daten);
            service.SpeicherTeilgenerator(2, "HA", "PV-A60P-270", p_ModuleDach2, 20, 225, katalog.GetPvModul("PV-A60P-270").Daten);
            var seite = p_Container.Resolve<IWechselrichterOberflaecheService>();
            // Only inverters whose article number is one of the two listed are kept; they are then
            // checked and saved as the selection.
            List<IWechselrichterVm> gewaehlt = seite.GetWechselrichter("141").Daten.Where(p_Wr => new[] { "WR-C-6000-1", "WR-D-5000-2" }.Contains(p_Wr.GetModel().Artikelnummer)).ToList();
            gewaehlt.ForEach(p_Wr => p_Wr.Checked = true);
            seite.SpeicherAusgewaehlteWechselrichter(gewaehlt);
            // Wie die Generatorseite meldet jedes Dach seine Änderung
            var generator = p_Container.Resolve<IEventAggregator>().GetEvent<GeneratorChangedEvent>();
            // Tuple fields: roof number, module count, a label and the same two angles as given to
            // SpeicherTeilgenerator; the count follows the parameter, so smaller projects are
            // announced consistently.
            generator.Publish(Tuple.Create(1, p_ModuleDach1, "A 320", 30.0, 180.0));
            generator.Publish(Tuple.Create(2, p_ModuleDach2, "A 270", 20.0, 225.0));
            // Returned so a caller can change a roof afterwards, as the yield test does for roof
            // 2.
            return service;
        }

        // Wie ErgebnisOberflaecheVm.OnNavigatedTo: Auslegung, Ergebnis an die Oberfläche, Ertrag, Abschluss gemeldet.
        public static DataList Auslegen(IUnityContainer p_Container)
        {
            // Runs the design once; the surface must hold this result before CalcErtrag, and the
            // completion event goes out only after the yield is computed.
            DataList ergebnis = p_Container.Resolve<IAuslegungsService>().StarteAuslegung();
            var oberflaeche = p_Container.Resolve<IErgebnisOberflaecheService>();
            oberflaeche.SetVerschaltungsErgebnis(ergebnis);
            oberflaeche.CalcErtrag();
            p_Container.Resolve<IEventAggregator>().GetEvent<AuslegungAbgeschlossenEvent>().Publish(ergebnis);
            return ergebnis;
        }

        [Fact]
        public void AuslegungUeberZweiDaecher()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);

            DataList ergebnis = container.Resolve<IAuslegungsService>().StarteAuslegung();

            Assert.NotEmpty(ergebnis.getKombinationen());
            Data optimal = container.Resolve<IErgebnisOberflaecheService>().GetOptimaleKombination(ergebnis);
            // Indexes 1 and 2 are roof numbers: all 20 modules of each roof must be connected in
            // the chosen combination.
            Assert.Equal(20, optimal.getAnzahlPVModuleAnInternerVerschaltung(1));
            Assert.Equal(20, optimal.getAnzahlPVModuleAnInternerVerschaltung(2));
            // Ohne Änderung seit dem letzten Lauf rechnet der Dienst nicht neu
            Assert.Null(container.Resolve<IAuslegungsService>().StarteAuslegung());
        }

        [Fact]
        public void ErsatzverschaltungWennNichtsPasst()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container, 1, 1);
            var warnungen = new List<Warnmeldung>();
            // Subscribed before the design runs, so the warning raised during it is caught;
            // exactly one warning, of kind Message, is expected.
            container.Resolve<IEventAggregator>().GetEvent<WarnungEvent>().Subscribe(warnungen.Add);

            DataList ergebnis = container.Resolve<IAuslegungsService>().StarteAuslegung();

            Assert.Equal(new[] { Warnmeldung.Message }, warnungen.ToArray());
            // Je Dach eine Verschaltung am ersten Wechselrichter, je Tracker ein Strang mit einem Modul
            List<Verschaltung> verschaltungen = ergebnis.getKombination(0).getVerschaltungen(false);
            // One connection per roof, in roof order 1 then 2, read from tracker 0 of each.
            Assert.Equal(new[] { 1, 2 }, verschaltungen.Select(p_V => p_V.getDachVonMPPT(0)));
            Assert.All(verschaltungen, p_V => Assert.Equal(1, p_V.getAnzahlModuleProStrangAnMPPT(0)));
        }

        [Fact]
        public void ErtragUndPerformanceRatio()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);
            Auslegen(container);

            IErtrag ertrag = container.Resolve<IErgebnisOberflaecheService>().GetErtag().Daten;

            // Frankfurt, nach Süden und Südwesten: rund 900 bis 1100 kWh je kWp, PR um 0,8
            double spezifisch = ertrag.Gesamtertrag / 11.8;
            // 11.8 kWp is 20 × 320 W + 20 × 270 W = 6400 W + 5400 W; a total of 11800 kWh, for
            // instance, gives 1000 kWh per kWp, inside the range.
            Assert.InRange(spezifisch, 750, 1250);
            Assert.InRange(ertrag.PerformanceRatio, 0.65, 0.95);

            // Dach 2 nach Norden, als 360° eingegeben: auch dafür gibt es einen Ertrag
            container = Starte(NeuerOrdner());
            // Overwrites roof 2 with azimuth 360 after Projekt; the event below has to be
            // published again with the same values, just as Projekt announces each roof.
            Projekt(container).SpeicherTeilgenerator(2, "HA", "PV-A60P-270", 20, 20, 360, container.Resolve<IGeneratorService>().GetPvModul("PV-A60P-270").Daten);
            container.Resolve<IEventAggregator>().GetEvent<GeneratorChangedEvent>().Publish(Tuple.Create(2, 20, "A 270", 20.0, 360.0));
            Auslegen(container);
            // Only success is checked here, not the amount.
            Assert.True(container.Resolve<IErgebnisOberflaecheService>().GetErtag().Erfolgreich);
        }

        [Fact]
        public void Anlagensummen()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);
            Auslegen(container);
            var oberflaeche = container.Resolve<IErgebnisOberflaecheService>();

            // Without an argument the optimum comes from the result that Auslegen handed over
            // through SetVerschaltungsErgebnis.
            Data optimal = oberflaeche.GetOptimaleKombination();
            IErtrag ertrag = oberflaeche.GetErtag().Daten;

            // The same 11800 W as in the yield test, compared to three decimals.
            Assert.Equal(11800, optimal.getGesamtPVLeistung_W(false), 3);
            // Jedes Exemplar einer Verschaltung trägt seinen Ertrag, die Summe ist der Gesamtertrag
            Assert.Equal(optimal.m_listVerschaltungenWieOft.Sum(), ertrag.VerschaltungsErtraege.Count);
            Assert.Equal(ertrag.Gesamtertrag, ertrag.VerschaltungsErtraege.Sum(p_V => p_V.Ertrag), 6);
        }

        [Fact]
        public void BetriebsbereichWarnung()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);
            Data optimal = container.Resolve<IErgebnisOberflaecheService>().GetOptimaleKombination(container.Resolve<IAuslegungsService>().StarteAuslegung());
            var warnungen = new List<Warnmeldung>();
            var aggregator = container.Resolve<IEventAggregator>();
            // Subscribed after the design, so only warnings caused by the two selections below are
            // recorded.
            aggregator.GetEvent<WarnungEvent>().Subscribe(warnungen.Add);
            // Resolved before the events are published, so it exists when they arrive; the test
            // sees its reaction only through WarnungEvent.
            var pruefung = container.Resolve<omron.ergebnis.viewmodels.ErgebnisVerschaltungVm>();

            aggregator.GetEvent<VerschaltungGewaehltEvent>().Publish(optimal.getVerschaltungen(false)[0]);
            // Ein Strang aus einem Modul liegt weit unter dem MPP-Fenster
            Verschaltung schlecht = optimal.getVerschaltungen(false)[0];
            // A new connection on the same inverter with a fresh terminal list, so the optimal
            // connection itself stays unchanged.
            var einModul = new Verschaltung { Wechselrichter = schlecht.Wechselrichter, ArrAnschlussklemmen = new Galnelio.Auslegung.Anschlussklemme.DataList() };
            // One entry per tracker, each using the module at tracker 0 of the original
            // connection.
            for (int i = 0; i < schlecht.Wechselrichter.ListMPPTracker.Count; i++)
                einModul.ArrAnschlussklemmen.setAnschlussklemme(schlecht.Wechselrichter.ListMPPTracker.Count, i, 1, 1, i, 1, 30, 0, schlecht.getPVModulAnMPPT(0));
            aggregator.GetEvent<VerschaltungGewaehltEvent>().Publish(einModul);

            // Order matters: the valid connection comes first and yields Ok, then the one-module
            // strings yield a range violation.
            Assert.Equal(new[] { Warnmeldung.Ok, Warnmeldung.Betriebsbereichsverletzug }, warnungen.ToArray());
        }

        [Fact]
        public void KennlinienPunkte()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);
            Data optimal = container.Resolve<IErgebnisOberflaecheService>().GetOptimaleKombination(container.Resolve<IAuslegungsService>().StarteAuslegung());
            Verschaltung v = optimal.getVerschaltungen(false)[0];
            var heiss = new List<System.Windows.Point>(); var mittel = new List<System.Windows.Point>(); var kalt = new List<System.Windows.Point>(); var grenze = new List<System.Windows.Point>();
            var puHeiss = new List<System.Windows.Point>(); var puMittel = new List<System.Windows.Point>(); var puKalt = new List<System.Windows.Point>();
            var nenn = new System.Windows.Point(); var empfohlen = new System.Windows.Point();

            // The seven lists and two points are passed by ref and filled by the call, for the
            // module, string length and string count at tracker 0.
            container.Resolve<IErgebnisOberflaecheService>().GetDiagrammPunkte(v.getPVModulAnMPPT(0), v.Wechselrichter, v.getAnzahlModuleProStrangAnMPPT(0), v.getAnzahlStraengeAnMPPT(0), 0,
                ref heiss, ref mittel, ref kalt, ref grenze, ref puHeiss, ref puMittel, ref puKalt, ref nenn, ref empfohlen);

            // 25 °C: von Isc mal Stränge bis Uoc mal Module pro Strang; kalt höhere, heiß niedrigere Spannung
            double uoc = (double)v.getPVModulAnMPPT(0).Uoc_V * v.getAnzahlModuleProStrangAnMPPT(0);
            // Example: 40 V Uoc and 10 modules per string give 400 V, accepted between 380 V and
            // 420 V.
            Assert.InRange(mittel.Max(p_P => p_P.X), uoc * 0.95, uoc * 1.05);
            Assert.InRange(mittel.Max(p_P => p_P.Y), (double)v.getPVModulAnMPPT(0).Isc_A * v.getAnzahlStraengeAnMPPT(0) * 0.95, (double)v.getPVModulAnMPPT(0).Isc_A * v.getAnzahlStraengeAnMPPT(0) * 1.05);
            Assert.True(kalt.Max(p_P => p_P.X) > mittel.Max(p_P => p_P.X) && heiss.Max(p_P => p_P.X) < mittel.Max(p_P => p_P.X));
            // Compared exactly, point by point: the 25 °C power curve must hold voltage times
            // current of the same points.
            Assert.Equal(mittel.Select(p_P => p_P.X * p_P.Y), puMittel.Select(p_P => p_P.Y));
            // Four points, two at each limit voltage, mark the lower and upper MPP limits.
            Assert.Equal(new[] { (double)v.Wechselrichter.UmppMin_V, (double)v.Wechselrichter.UmppMin_V, (double)v.Wechselrichter.UmppMax_V, (double)v.Wechselrichter.UmppMax_V }, grenze.Select(p_P => p_P.X));

            // Das Diagramm: ist danach keine Verschaltung gewählt, bleiben auch Nenn- und Empfehlungspunkt nicht stehen
            var diagramm = container.Resolve<viewmodels.DiagrammVm>();
            var gewaehlt = container.Resolve<IEventAggregator>().GetEvent<VerschaltungGewaehltEvent>();
            gewaehlt.Publish(v);
            Assert.Single(diagramm.Rated);
            gewaehlt.Publish(null);
            Assert.Empty(diagramm.Rated);
            Assert.Empty(diagramm.Recommended);
        }

        [Fact]
        public void NachverschaltungBerechnetErtragNeu()
        {
            var container = Starte(NeuerOrdner());
            Projekt(container);
            var oberflaeche = container.Resolve<IErgebnisOberflaecheService>();
            var auslegung = container.Resolve<IAuslegungsService>();
            var anlage = container.Resolve<viewmodels.ErgebnisProjektVm>();
            Data optimal = oberflaeche.GetOptimaleKombination(Auslegen(container));
            // Replaces the service's combination list with one that holds only the optimum, so it
            // is combination 0, the one the rewiring writes into.
            auslegung.SetKombination(new DataList());
            auslegung.GetKombination().addKombination(optimal);
            // Yield before the change, as computed by Auslegen.
            double vorher = oberflaeche.GetErtag().Daten.Gesamtertrag;

            // Wie VerschaltungVm.Nachverschalten: am ersten Tracker ein Modul je Strang weniger
            Verschaltung alt = optimal.getVerschaltungen(false)[0];
            IVerschaltungM modell = container.Resolve<IVerschaltungM>();
            modell.Verschaltung = alt;
            modell.Anzahl = optimal.m_listVerschaltungenWieOft[0];
            // One input per tracker, copying string count and roof; only tracker 0 loses one
            // module per string.
            for (int i = 0; i < alt.Wechselrichter.AnzahlMppTracker; i++)
            {
                IMpptEingabeM mppt = container.Resolve<IMpptEingabeM>();
                mppt.Strang = alt.getAnzahlStraengeAnMPPT(i);
                mppt.ModuleAnzahl = alt.getAnzahlModuleProStrangAnMPPT(i) - (i == 0 ? 1 : 0);
                mppt.Modulfeld = alt.getDachVonMPPT(i);
                modell.MpptListe.Add(mppt);
            }
            // VerschalteNach builds the new connection from the model;
            // SetVerschaltungInKombination then puts it in place of the old one inside optimal,
            // which the Same assertion checks.
            IVerschaltungM neu = auslegung.VerschalteNach(modell);
            auslegung.SetVerschaltungInKombination(neu);
            // Yield recomputed for the changed combination, passed explicitly.
            IErtrag ertrag = oberflaeche.CalcErtrag(auslegung.GetKombination().getKombination(0)).Daten;
            // Wie NachverschaltungVm danach: die Anlagensummen zeigen die neue Kombination
            container.Resolve<IEventAggregator>().GetEvent<AktualisiereErgebnisProjektEvent>().Publish(optimal);

            Assert.Same(neu.Verschaltung, optimal.getVerschaltungen(false)[0]);
            Assert.Equal(alt.getAnzahlModuleProStrangAnMPPT(0) - 1, neu.MpptListe[0].ModuleAnzahl);
            Assert.True(ertrag.Gesamtertrag < vorher);
            // Ertrag und PR der Zeile sind die der neuen Verschaltung, nicht die der alten
            IVerschaltungsErtrag zeile = ertrag.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == 0);
            // Row 0 belongs to the first connection; its yield and ratio must have been copied
            // onto the new model.
            Assert.Equal(zeile.Ertrag, neu.Jahresertrag);
            Assert.Equal(zeile.PerformanceRatio, neu.PerformanceRation);
            string pvLeistung = anlage.PvLeistungGesamt;
            // Example: if tracker 0 has 2 strings of 320 W modules and the connection occurs once,
            // losing one module per string drops 640 W, from 11.80 to 11.16 kW, so the text no
            // longer matches 11.8.
            Assert.Equal((optimal.getGesamtPVLeistung_W(true) / 1000).ToString("F2", CultureInfo.CurrentUICulture), pvLeistung);
            Assert.NotEqual((11.8).ToString("F2", CultureInfo.CurrentUICulture), pvLeistung);
        }

        // Nach gruppieren() liegen gleiche Verschaltungen nicht nebeneinander (A, B, A gibt 2, 1, 0):
        // das Zurückschreiben ersetzt beide A und lässt B stehen.
        [Fact]
        public void ZurueckschreibenNachGruppieren()
        {
            var container = Starte(NeuerOrdner());
            IVerwaltungsService service = Projekt(container);
            var auslegung = container.Resolve<IAuslegungsService>();
            // Builds a connection on the first design inverter with one terminal entry of roof 1's
            // module; connections built this way differ only in module count.
            Func<int, Verschaltung> verschaltung = p_Module =>
            {
                var v = new Verschaltung { Wechselrichter = service.GetAuslegungsWechselrichter()[0], ArrAnschlussklemmen = new Galnelio.Auslegung.Anschlussklemme.DataList() };
                v.ArrAnschlussklemmen.setAnschlussklemme(1, 0, p_Module, 1, 0, 1, 30, 180, service.GetAuslegungsPvModul(1));
                return v;
            };
            Verschaltung a = verschaltung(10), b = verschaltung(12), neu = verschaltung(11);
            var kombination = new Data();
            kombination.addVerschaltung(a, 1);
            kombination.addVerschaltung(b, 1);
            // A separate object with the same 10 modules as a, not a itself.
            kombination.addVerschaltung(verschaltung(10), 1);
            // Groups the list; the returned list is discarded, only the effect on counts and order
            // matters.
            kombination.getVerschaltungen(true);
            auslegung.SetKombination(new DataList());
            auslegung.GetKombination().addKombination(kombination);
            IVerschaltungM modell = container.Resolve<IVerschaltungM>();
            modell.VerschaltungAlt = a;
            modell.Verschaltung = neu;

            // Only VerschaltungAlt and Verschaltung are set; combination 0 is the one set just
            // above.
            auslegung.SetVerschaltungInKombination(modell);

            // The counts stay as they were; only the connections are replaced.
            Assert.Equal(new[] { 2, 1, 0 }, kombination.m_listVerschaltungenWieOft);
            Assert.Equal(new[] { neu, b, neu }, kombination.getVerschaltungen(false));
        }

        [Fact]
        public void AuslegungUndErtragImProjekt()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "dach.pvp");
            var container = Starte(ordner);
            // Writes the freshly resolved project to the file, so OeffneProjekt has a file to open
            // and SpeichereProjekt a place to write.
            container.Resolve<IFileAccessService>().Serialize(container.Resolve<IProjekt>(), datei);
            var service = container.Resolve<IVerwaltungsService>();
            service.OeffneProjekt(datei);
            // The project data is entered after opening, so it belongs to the opened file.
            Projekt(container);
            var oberflaeche = container.Resolve<IErgebnisOberflaecheService>();
            Data optimal = oberflaeche.GetOptimaleKombination(Auslegen(container));
            // Wie NachverschaltungVm beim Speichern: die erste Kombination wird die Auslegung
            service.SpeicherAuslegung(optimal);
            // Total read before saving, for comparison after reopening.
            double gesamt = oberflaeche.GetErtag().Daten.Gesamtertrag;
            Assert.True(service.SpeichereProjekt());

            // A second container on the same folder, as at a new program start; it shares nothing
            // with the first but the folder and the file.
            var geoeffnet = Starte(ordner);
            geoeffnet.Resolve<IVerwaltungsService>().OeffneProjekt(datei);

            var ertrag = geoeffnet.Resolve<IErgebnisOberflaecheService>().GetErtag();
            Assert.True(ertrag.Erfolgreich);
            // Yield read from the reopened project without running the design, equal to six
            // decimals.
            Assert.Equal(gesamt, ertrag.Daten.Gesamtertrag, 6);
            Assert.Equal(optimal.m_listVerschaltungenWieOft.Sum(), ertrag.Daten.VerschaltungsErtraege.Count);
            Assert.Equal(20, geoeffnet.Resolve<IVerwaltungsService>().LadeAuslegung().getAnzahlPVModuleAnInternerVerschaltung(1));
            // Die gespeicherte Auslegung bleibt: kein neuer Lauf nach dem Öffnen
            Assert.Null(geoeffnet.Resolve<IAuslegungsService>().StarteAuslegung());
        }
    }
}

namespace System.Windows
{
    /// <summary>
    /// Empty type in System.Windows that answers lookups of Window once the resolver above returns
    /// this assembly for PresentationFramework.
    /// </summary>
    public class Window { }
}
