using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Galnelio.Artikel;
using Galnelio.Artikel.Data;
using Galnelio.Artikel.PVM.Data;
using Galnelio.Artikel.WR.Data;
using Galnelio.Auslegung.Kombination;
using Galnelio.Common.Data;
using Galnelio.Druck;
using Galnelio.Interface.Elektrik;
using Galnelio.Typ;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.common;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.druck;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using PresentationCore.Mono;
using Xunit;
using CultureInfo = System.Globalization.CultureInfo;

// Monos Druckdienst verträgt keine gleichzeitigen Druckaufträge.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace omron.druck.Tests
{
    /// <summary>
    /// Die Engine des Moduls, die sich die gedruckten Texte merkt und die Seiten als Bilder sammelt
    /// (libgdiplus setzt Text in Millimetern nicht sichtbar, daher die Texte an doPrintText).
    /// </summary>
    public class AufzeichnendeEngine : engine.PrintEngine
    {
        public static readonly List<AufzeichnendeEngine> Erzeugt = new List<AufzeichnendeEngine>();
        public readonly List<string> Texte = new List<string>();

        public AufzeichnendeEngine(IVerwaltungsService p_VerwaltungsService) : base(p_VerwaltungsService)
        {
            PrintToImage = new PrintToImage();
            Erzeugt.Add(this);
        }

        public override void doPrintText(string p_text, Font p_font, Brush p_brush, RectangleF p_layoutRectangle, StringFormat p_format)
        {
            if (PrintInProgess && !string.IsNullOrEmpty(p_text)) Texte.Add(p_text);
            base.doPrintText(p_text, p_font, p_brush, p_layoutRectangle, p_format);
        }
    }

    public class DruckTests
    {
        static WertMitEinheit W(double p_Wert, Unit p_Einheit) { return new WertMitEinheit(p_Wert, p_Einheit); }

        static Elektrisch E(double p_Wert, double p_Tk, Unit p_Einheit)
        {
            return new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(W(p_Wert, p_Einheit), null), new Temperaturkoeffizient(p_Tk)),
                                  new TechnischerWertMitTK(new TechnischerWert(W(p_Wert, p_Einheit), null), new Temperaturkoeffizient(p_Tk)));
        }

        static IPVModul PvModul()
        {
            var m = new PVModul();
            m.Artikelnummer = new Artikelnummer("PVM-300", "", "", "");
            m.Hersteller = new Hersteller("H1", "Hersteller 1");
            m.Pmpp = E(300, -1.2, Unit.WATT);
            m.Umpp = E(32.5, -0.15, Unit.VOLT);
            m.Impp = E(9.25, 0.004, Unit.AMPERE);
            m.Uoc = E(39.5, -0.12, Unit.VOLT);
            m.Isc = E(9.8, 0.005, Unit.AMPERE);
            m.Zelle = new Zelle(new ModelParameter { InReihe = W(60, Unit.STUECK) }, Zellen.MONOKRISTALLIEN, Zellenmaterial.SILIZIUM);
            return new VerschaltungsPvModul(m);
        }

        static IWechselrichter Wechselrichter()
        {
            var wr = new Wechselrichter();
            wr.Artikelnummer = new Artikelnummer("WR-5000", "", "", "");
            wr.Hersteller = new Hersteller("H2", "Hersteller 2");
            wr.Beschreibung = new BeschreibungsList();
            wr.Beschreibung[Beschreibungsart.BESCHREIBUNG] = new MehrsprachlicherText();
            wr.Beschreibung[Beschreibungsart.BESCHREIBUNG][new Galnelio.Common.Data.CultureInfo()] = "WR 5000";
            wr.Mppt = new MppTList { new MppTracker(2, new UMPPBereich(W(200, Unit.VOLT), W(800, Unit.VOLT)), W(20, Unit.AMPERE), null, W(1000, Unit.VOLT), W(6000, Unit.WATT), null, null, true, true) };
            wr.PACNenn = W(5000, Unit.WATT);
            wr.PACMax = W(5000, Unit.WATT);
            wr.PMax = W(5150, Unit.WATT);
            wr.EinspeisephasenAnzahl = 3;
            return new VerschaltungsWechselrichter(wr);
        }

        /// <summary>
        /// Die Auslegung des Dachs (Teilgenerator 1): zwei Strings zu 9 Modulen am MPP-Tracker 1, gebaut
        /// wie die Ersatzauslegung von 012.
        /// </summary>
        static DataList Auslegung(IWechselrichter p_Wr, IPVModul p_Modul)
        {
            var verschaltung = new Galnelio.Auslegung.Verschaltung { Wechselrichter = p_Wr, PVModul = p_Modul, ArrAnschlussklemmen = new Galnelio.Auslegung.Anschlussklemme.DataList() };
            verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 0, 9, 1, 0, 1, 30, 0, p_Modul);
            verschaltung.ArrAnschlussklemmen.setAnschlussklemme(2, 1, 9, 1, 0, 1, 30, 0, p_Modul);
            var kombination = new Data();
            kombination.addVerschaltung(verschaltung, 1);
            var auslegung = new DataList();
            auslegung.addKombination(kombination);
            return auslegung;
        }

        /// <summary>
        /// Ein Programmstart mit dem Druckmodul und den Diensten der anderen Module für ein kleines
        /// Projekt: ein Dach mit 18 Modulen, ein Wechselrichter, Auslegung und Ertrag.
        /// </summary>
        static IUnityContainer Starte(IAntwortObjekt<IStandortM> p_Standort, List<string> p_Ereignisse, bool p_ModulBekannt = true)
        {
            WpfErsatz.Installieren();
            var container = new UnityContainer();
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.Resolve<IEventAggregator>().GetEvent<ProjektSpeichernEvent>().Subscribe(o => p_Ereignisse.Add("gespeichert"));
            container.RegisterInstance<IAntwortHelperService>(new AntwortHelfer());

            IWechselrichter wr = Wechselrichter();
            DataList auslegung = Auslegung(wr, PvModul());
            var pvModulM = Attrappe.Von<IPvModulM>(new { Name = "PVM 300", DcNennleistungW = 300.0, Zelltyp = "ZELLENTYP_MONOKRISTALLIEN", Modultechnologie = "ZELLENMATERIAL_SILIZIUM" });
            var teilgenerator = Attrappe.Von<ITeilgenerator>(new { PvModulHersteller = "H1", PvModulSolSArtNr = "PVM-300", Modulanzahl = 18, Neigung = 30.0, Modul = pvModulM });
            var generatorStandort = Attrappe.Von<IGeneratorStandort>(new { ModultemperaturMin = -10.0, ModultemperaturMax = 70.0, CosPhi = 1.0, LeistungsverhaeltnisMin = 80.0, LeistungsverhaeltnisMax = 120.0 });
            container.RegisterInstance(Attrappe.Von<IVerwaltungsService>(new
            {
                LadeProjektnamen = "Halle 4",
                LadeStandort = "501",
                LadeLand = "10004",
                GetTeilgeneratoren = new Func<Dictionary<int, ITeilgenerator>>(() => new Dictionary<int, ITeilgenerator> { { 1, teilgenerator } }),
                LadeTeilgenerator = new Func<int, ITeilgenerator>(n => teilgenerator),
                LadeGeneratorStandort = generatorStandort,
                GetAuslegungsWechselrichter = new List<IWechselrichter> { wr }
            }));
            container.RegisterInstance(Attrappe.Von<IGeneratorService>(new
            {
                GetPvModul = new Func<string, IAntwortObjekt<IPvModulM>>(nr => p_ModulBekannt ? AntwortHelfer.Ja(pvModulM) : AntwortHelfer.Nein<IPvModulM>()),
                GetHersteller = new Func<string, IAntwortObjekt<IHerstellerM>>(id => AntwortHelfer.Ja(Attrappe.Von<IHerstellerM>(new { Name = "Hersteller 1" })))
            }));
            var ertrag = AntwortHelfer.Ja(Attrappe.Von<IErtrag>(new
            {
                Gesamtertrag = 5100.0,
                PerformanceRatio = 0.82,
                VerschaltungsErtraege = new List<IVerschaltungsErtrag> { Attrappe.Von<IVerschaltungsErtrag>(new { Ertrag = 5100.0, PerformanceRatio = 0.82 }) }
            }));
            container.RegisterInstance(Attrappe.Von<IErgebnisOberflaecheService>(new
            {
                GetVerschaltungsErgebnis = AntwortHelfer.Ja(auslegung),
                GetOptimaleKombination = auslegung.getKombinationen()[0],
                HasErtrag = true,
                GetErtag = ertrag,
                GetDiagramm = new Func<DiagrammArt, IWechselrichter, IPVModul, int, int, int, double, double, IAntwortObjekt<Image>>(
                    (art, w, m, mpp, s, n, b, h) => AntwortHelfer.Ja<Image>(Diagramm((int)b, (int)h)))
            }));
            var rohdaten = Attrappe.Von<IRohdatenM>(new { Breitengrad = 51.3, Laengengrad = 9.5, HNN = 160.0, Einstrahlungen = Enumerable.Range(1, 12).ToDictionary(m => m, m => 85.0) });
            container.RegisterInstance(Attrappe.Von<IStandortService>(new
            {
                GetStandortById = new Func<string, IAntwortObjekt<IStandortM>>(id => p_Standort),
                GetRohdaten = new Func<string, IAntwortObjekt<IRohdatenM>>(id => AntwortHelfer.Ja(rohdaten)),
                GetLandByKategorieId = new Func<string, IAntwortObjekt<IKategorieM>>(id => AntwortHelfer.Ja(Attrappe.Von<IKategorieM>(new { Names = new Dictionary<string, string> { { "de-DE", "Deutschland" } } })))
            }));

            new ModuleInit(container).Initialize();
            // Die Engine des Moduls, dazu aufzeichnend
            container.RegisterType<IPrintEngine, AufzeichnendeEngine>();
            return container;
        }

        /// <summary>Ein Diagrammbild mit 96 dpi (wie gerenderte Diagramme; libgdiplus gibt neuen Bildern 0 dpi).</summary>
        static Image Diagramm(int p_Breite, int p_Hoehe)
        {
            var bild = new Bitmap(p_Breite, p_Hoehe);
            bild.SetResolution(96, 96);
            return bild;
        }

        static IAntwortObjekt<IStandortM> Kassel()
        {
            return AntwortHelfer.Ja(Attrappe.Von<IStandortM>(new { KategorieId = "10004", RohdatenId = "R501", Names = new Dictionary<string, string> { { "de-DE", "Kassel" } } }));
        }

        /// <summary>Die Fußzeilen "Produkt - Version - Seite / Seite im Bereich / Seiten".</summary>
        static List<int[]> Fusszeilen(AufzeichnendeEngine p_Engine)
        {
            return p_Engine.Texte.Select(t => Regex.Match(t, @" - (\d+) / (\d+) / (\d+)$")).Where(m => m.Success)
                           .Select(m => new[] { int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[3].Value) }).ToList();
        }

        // D1: Drucken aus dem Menü, wie das Modul den Dienst registriert: erst gespeichert, dann jede Seite
        // mit Kopf und Fußzeile (Seite i von n, n = gedruckte Seiten), die vier Teile des Berichts in
        // Reihenfolge, über Seitengrenzen fortgesetzt.
        [Fact]
        public void D1_ProjektberichtDrucken()
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            var ereignisse = new List<string>();
            IUnityContainer container = Starte(Kassel(), ereignisse);
            AufzeichnendeEngine.Erzeugt.Clear();

            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());

            Assert.Equal(new[] { "gespeichert" }, ereignisse);
            AufzeichnendeEngine engine = AufzeichnendeEngine.Erzeugt.Single();
            int seiten = engine.PrintToImage.BilderListe.Count;
            Assert.True(seiten >= 1);
            Assert.Equal(Enumerable.Range(1, seiten), Fusszeilen(engine).Select(f => f[0]));
            Assert.All(Fusszeilen(engine), f => Assert.Equal(seiten, f[2]));
            Assert.Equal(seiten, engine.Texte.Count(t => t == "Projektbericht"));
            Assert.Contains("Projekt: Halle 4", engine.Texte);

            string[] abschnitte = { "Projektdaten", "Gesamtertrag", "PV-Generator 1: Teilgenerator", "Verschaltung 1 = 1 x Hersteller 2 WR 5000", "Wechselrichterdaten" };
            List<int> stellen = abschnitte.Select(a => engine.Texte.FindIndex(t => t.StartsWith(a))).ToList();
            Assert.DoesNotContain(-1, stellen);
            Assert.Equal(stellen.OrderBy(i => i), stellen);
            // die Diagramme der Tracker (Titel "MPPT 1") nach den Wechselrichterdaten
            Assert.True(engine.Texte.LastIndexOf("MPPT 1") > stellen.Last());
            Assert.Contains("Kassel", engine.Texte);
            // die höchste MPP-Spannung der Strings (kalt, 9 x 37,75 V), nicht ihre Leerlaufspannung (9 x 43,7 V)
            Assert.Equal("339,75 V", engine.Texte[engine.Texte.IndexOf("Max. MPP-Spannung") + 1]);
            Assert.Equal("393,30 V", engine.Texte[engine.Texte.IndexOf("Max. PV-Spannung") + 1]);
            if (seiten > 1)
            {
                Assert.Contains(engine.Texte, t => t.EndsWith(" (Fortsetzung)"));
            }
        }

        // D1 Vorschau aus dem Menü: die Vorschau zeigt den Bericht, "Drucken" darin druckt ihn; beide
        // Durchgänge zählen ihre Seiten für sich (die Gesamtzahl verdoppelt sich nicht).
        [Fact]
        public void D1_DruckvorschauUndDrucken()
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            IUnityContainer container = Starte(Kassel(), new List<string>());
            AufzeichnendeEngine.Erzeugt.Clear();
            var konfiguration = container.Resolve<IDruckKonfiguration>();
            konfiguration.Preview = true;
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (o, e) =>
            {
                Form vorschau = Application.OpenForms.OfType<Form>().FirstOrDefault();
                if (vorschau != null && AufzeichnendeEngine.Erzeugt.Single().PrintToImage.BilderListe.Count > 0)
                {
                    timer.Stop();
                    vorschau.DialogResult = DialogResult.OK;
                }
            };
            timer.Start();

            container.Resolve<IDruckService>().Drucken(konfiguration);

            AufzeichnendeEngine engine = AufzeichnendeEngine.Erzeugt.Single();
            int seiten = engine.PrintToImage.BilderListe.Count / 2;
            Assert.True(seiten >= 1);
            Assert.Equal(Enumerable.Range(1, seiten).Concat(Enumerable.Range(1, seiten)), Fusszeilen(engine).Select(f => f[0]));
            Assert.All(Fusszeilen(engine), f => Assert.Equal(seiten, f[2]));
        }

        // Ist der Standort nicht zu finden, gibt GetStandort eine Warnung statt einer Ausnahme, und der
        // Bericht lässt die Projektdaten weg (der Ertrag bleibt); fehlt das PV-Modul eines Dachs im
        // Katalog, fehlt dessen Tabelle, der Druck endet aber.
        [Fact]
        public void D1_OhneStandortUndModul()
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            IUnityContainer container = Starte(AntwortHelfer.Nein<IStandortM>(), new List<string>(), false);
            AufzeichnendeEngine.Erzeugt.Clear();

            Assert.False(container.Resolve<IDruckService>().GetStandort("501").Erfolgreich);
            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());

            List<string> texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.DoesNotContain(texte, t => t.StartsWith("Projektdaten") || t.StartsWith("PV-Generator 1"));
            Assert.Contains("Gesamtertrag", texte);
            Assert.Contains(texte, t => t.StartsWith("Verschaltung 1 = 1 x"));
        }
    }
}
