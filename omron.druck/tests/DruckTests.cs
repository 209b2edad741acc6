using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Galnelio.Auslegung;
using Galnelio.Druck;
using Galnelio.Interface.Elektrik;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.druck;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.ergebnis.Tests;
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

    /// <summary>Eine kurze Seite: 180 mm unterer Rand (auf A4 bleiben 100 mm), oder der gegebene.</summary>
    public class KurzeSeite : AufzeichnendeEngine
    {
        private readonly float m_Unten;

        public KurzeSeite(IVerwaltungsService p_VerwaltungsService) : this(p_VerwaltungsService, 180) { }

        protected KurzeSeite(IVerwaltungsService p_VerwaltungsService, float p_Unten) : base(p_VerwaltungsService)
        {
            m_Unten = p_Unten;
        }

        public override void DefaultBorder_mm(ref float r_Links, ref float r_Oben, ref float r_Rechts, ref float r_Unten)
        {
            base.DefaultBorder_mm(ref r_Links, ref r_Oben, ref r_Rechts, ref r_Unten);
            r_Unten = m_Unten;
        }
    }

    /// <summary>
    /// Der Ergebnisdienst des Moduls omron.ergebnis; nur seine Diagramme rendert WPF (XamChart), das unter Mono fehlt: hier ein
    /// leeres Bild mit 96 dpi in der verlangten Größe (libgdiplus gibt neuen Bildern 0 dpi).
    /// </summary>
    public class ErgebnisOhneWpf : omron.ergebnis.services.ErgebnisOberflaecheService, IErgebnisOberflaecheService
    {
        protected readonly IAntwortHelperService m_Antwort;

        public ErgebnisOhneWpf(IUnityContainer p_C, IAntwortHelperService p_A, IVerwaltungsService p_V, IGeneratorOberflaecheService p_G, IStandortService p_S, IEventAggregator p_E)
            : base(p_C, p_A, p_V, p_G, p_S, p_E)
        {
            m_Antwort = p_A;
        }

        public new virtual IAntwortObjekt<Image> GetDiagramm(DiagrammArt p_Art, IWechselrichter p_Wr, IPVModul p_Modul, int p_Mpp, int p_Straenge, int p_Module, double p_Breite, double p_Hoehe)
        {
            var bild = new Bitmap((int)p_Breite, (int)p_Hoehe);
            bild.SetResolution(96, 96);
            return m_Antwort.GetAntwortObjekt<Image>(true, bild);
        }
    }

    /// <summary>Der Standortdienst des Moduls omron.verwaltung, der zu keinem Standort ein Land findet.</summary>
    public class StandortOhneLand : omron.verwaltung.services.StandortService, IStandortService
    {
        private readonly IAntwortHelperService m_Antwort;

        public StandortOhneLand(IFileAccessService p_F, IUnityContainer p_C, IAntwortHelperService p_A) : base(p_F, p_C, p_A)
        {
            m_Antwort = p_A;
        }

        public new IAntwortObjekt<IKategorieM> GetLandByKategorieId(string p_KategorieId)
        {
            return m_Antwort.GetAntwortObjekt<IKategorieM>(false, null);
        }
    }

    public class DruckTests
    {
        /// <summary>
        /// Ein Programmstart wie im Bootstrapper mit dem Projekt der Ergebnistests (omron.ergebnis): Frankfurt, zwei Dächer aus
        /// dem Katalog (omron.generator), zwei Wechselrichter (omron.wechselrichter), Auslegung und Ertrag; dazu die aufzeichnende Engine.
        /// </summary>
        static IUnityContainer Starte(List<string> p_Ereignisse)
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            IUnityContainer container = ErgebnisTests.Starte(ErgebnisTests.NeuerOrdner());
            container.RegisterType<IErgebnisOberflaecheService, ErgebnisOhneWpf>(new ContainerControlledLifetimeManager());
            container.Resolve<IEventAggregator>().GetEvent<ProjektSpeichernEvent>().Subscribe(o => p_Ereignisse.Add("gespeichert"));
            container.Resolve<IVerwaltungsService>().SpeichereProjektnamen("Halle 4");
            ErgebnisTests.Projekt(container);
            ErgebnisTests.Auslegen(container);
            container.RegisterType<IPrintEngine, AufzeichnendeEngine>();
            AufzeichnendeEngine.Erzeugt.Clear();
            return container;
        }

        /// <summary>Die Fußzeilen "Produkt - Version - Seite / Seite im Bereich / Seiten".</summary>
        static List<int[]> Fusszeilen(AufzeichnendeEngine p_Engine)
        {
            return p_Engine.Texte.Select(t => Regex.Match(t, @" - (\d+) / (\d+) / (\d+)$")).Where(m => m.Success)
                           .Select(m => new[] { int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[3].Value) }).ToList();
        }

        // Drucken aus dem Menü, wie das Modul den Dienst registriert: erst gespeichert, dann jede Seite mit Kopf und
        // Fußzeile (Seite i von n, n = gedruckte Seiten), die Teile des Berichts in Reihenfolge, über Seitengrenzen
        // fortgesetzt: Standort, beide Dächer, die Auslegung mit ihrem Wechselrichter und der Ertrag des Projekts.
        [Fact]
        public void ProjektberichtDrucken()
        {
            var ereignisse = new List<string>();
            IUnityContainer container = Starte(ereignisse);

            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());

            Assert.Equal(new[] { "gespeichert" }, ereignisse);
            AufzeichnendeEngine engine = AufzeichnendeEngine.Erzeugt.Single();
            List<string> texte = engine.Texte;
            int seiten = engine.PrintToImage.BilderListe.Count;
            Assert.Equal(Enumerable.Range(1, seiten), Fusszeilen(engine).Select(f => f[0]));
            Assert.All(Fusszeilen(engine), f => Assert.Equal(seiten, f[2]));
            Assert.Equal(seiten, texte.Count(t => t == "Projektbericht"));
            Assert.Contains("Projekt: Halle 4", texte);

            var oberflaeche = container.Resolve<IErgebnisOberflaecheService>();
            Verschaltung verschaltung = oberflaeche.GetOptimaleKombination().getVerschaltungen(false)[0];
            string wechselrichter = verschaltung.Wechselrichter.Hersteller + " " + verschaltung.Wechselrichter.Typ;
            string[] abschnitte = { "Projektdaten", "Gesamtertrag", "PV-Generator 1: Teilgenerator", "PV-Generator 2: Teilgenerator",
                                    "Verschaltung 1 = " + oberflaeche.GetOptimaleKombination().m_listVerschaltungenWieOft[0] + " x " + wechselrichter, "Wechselrichterdaten" };
            List<int> stellen = abschnitte.Select(a => texte.FindIndex(t => t.StartsWith(a))).ToList();
            Assert.DoesNotContain(-1, stellen);
            Assert.Equal(stellen.OrderBy(i => i), stellen);
            Assert.Contains(texte, t => t.EndsWith(" (Fortsetzung)"));
            // die Diagramme der Tracker (Titel "MPPT 1") nach den Wechselrichterdaten
            Assert.True(texte.LastIndexOf("MPPT 1") > stellen.Last());
            Assert.Equal(new[] { "Deutschland", "Frankfurt am Main" }, new[] { texte[texte.IndexOf("Land") + 1], texte[texte.IndexOf("Ort") + 1] });
            Assert.Equal(new[] { "A-60M 320", "A-60P 270" }, texte.Select((t, i) => t == "Modultyp" ? texte[i + 1] : null).Where(t => t != null));
            Assert.Equal(wechselrichter, texte[texte.IndexOf("Name") + 1]);
            int strings = texte.IndexOf("Strings x Module");
            Assert.Equal(new[] { 0, 1 }.Select(m => verschaltung.getAnzahlStraengeAnMPPT(m) + " x " + verschaltung.getAnzahlModuleProStrangAnMPPT(m)), texte.Skip(strings + 1).Take(2));
            Assert.Contains(oberflaeche.GetErtag().Daten.Gesamtertrag.ToString("F2", CultureInfo.CurrentUICulture) + " kWh", texte);
            // die höchste MPP-Spannung der Strings, nicht ihre Leerlaufspannung (die höchste bei -10 °C)
            Assert.Equal(texte[texte.IndexOf("Strang-Leerlaufspannung bei -10 °C") + 1], texte[texte.IndexOf("Max. PV-Spannung") + 1]);
            Assert.NotEqual(texte[texte.IndexOf("Max. PV-Spannung") + 1], texte[texte.IndexOf("Max. MPP-Spannung") + 1]);
        }

        // Vorschau aus dem Menü: die Vorschau zeigt den Bericht, "Drucken" darin druckt ihn; beide
        // Durchgänge zählen ihre Seiten für sich (die Gesamtzahl verdoppelt sich nicht).
        [Fact]
        public void DruckvorschauUndDrucken()
        {
            IUnityContainer container = Starte(new List<string>());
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

        // Passt die Standorttabelle nicht auf die Seite, geht sie auf der nächsten weiter, bis zur letzten Zeile.
        [Fact]
        public void StandortUeberZweiSeiten()
        {
            IUnityContainer container = Starte(new List<string>());
            container.RegisterType<IPrintEngine, KurzeSeite>();
            var konfiguration = container.Resolve<IDruckKonfiguration>();
            konfiguration.Generator = konfiguration.Auslegung = konfiguration.Ertrag = false;

            container.Resolve<IDruckService>().Drucken(konfiguration);

            List<string> texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.Contains("Projektdaten (Fortsetzung)", texte);
            Assert.Contains("Höhe über NN", texte);
        }

        // Ist der Standort nicht zu finden, gibt GetStandort eine Warnung statt einer Ausnahme, und der Bericht lässt
        // die Projektdaten weg; Dächer, Ertrag und Auslegung bleiben. Fehlt nur sein Land, bleibt das Land leer.
        [Fact]
        public void OhneStandort()
        {
            IUnityContainer container = Starte(new List<string>());
            container.Resolve<IVerwaltungsService>().SpeichereStandort("999");

            Assert.False(container.Resolve<IDruckService>().GetStandort("999").Erfolgreich);
            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());

            List<string> texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.DoesNotContain(texte, t => t.StartsWith("Projektdaten"));
            Assert.Contains("Gesamtertrag", texte);
            Assert.Contains(texte, t => t.StartsWith("PV-Generator 2"));
            Assert.Contains(texte, t => t.StartsWith("Verschaltung 1 = "));

            container = Starte(new List<string>());
            container.RegisterType<IStandortService, StandortOhneLand>(new ContainerControlledLifetimeManager());
            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());
            texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.Equal("Frankfurt am Main", texte[texte.IndexOf("Ort") + 1]);
        }

        // Ein Standort in Dänemark, nur für Anlagen bis 6 kW, mit 11,8 kW: passt der Hinweis darauf nicht mehr unter die
        // fertige Standorttabelle, steht er oben auf der nächsten Seite, die Tabelle nur einmal, der Ertrag danach.
        [Fact]
        public void DaenemarkHinweisAufDerNaechstenSeite()
        {
            IUnityContainer container = Starte(new List<string>());
            var verwaltung = container.Resolve<IVerwaltungsService>();
            verwaltung.SpeichereLand("10131");
            verwaltung.SpeicherGeneratorStandort("501", false, -10, 70, 4.6, CosPhiArt.Induktiv, 1.0, 80, 120, true, -10, 10, 0);
            container.RegisterType<IPrintEngine, HalbeSeite>();
            var konfiguration = container.Resolve<IDruckKonfiguration>();
            konfiguration.Generator = konfiguration.Auslegung = false;

            container.Resolve<IDruckService>().Drucken(konfiguration);

            List<string> texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.Equal(1, texte.Count(t => t == "Höhe über NN"));
            Assert.Equal(new[] { "Höhe über NN", "Projektbericht", "Die Anlagenleistung liegt über 6 kW.", "Gesamtertrag" },
                         texte.Where(t => t == "Höhe über NN" || t == "Projektbericht" || t.StartsWith("Die Anlagenleistung") || t == "Gesamtertrag").SkipWhile(t => t != "Höhe über NN").Take(4));
            Assert.Equal("Projektdaten (Fortsetzung)", texte[texte.IndexOf("Die Anlagenleistung liegt über 6 kW.") - 1]);
        }

        // Misslingen die Diagramme (der Dienst meldet einen Fehler ohne Bild), lässt der Bericht die Diagramme des Trackers
        // weg und kommt bis zum Ende.
        [Fact]
        public void OhneDiagramme()
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
            IUnityContainer container = ErgebnisTests.Starte(ErgebnisTests.NeuerOrdner());
            container.RegisterType<IErgebnisOberflaecheService, ErgebnisOhneDiagramme>(new ContainerControlledLifetimeManager());
            ErgebnisTests.Projekt(container);
            ErgebnisTests.Auslegen(container);
            container.RegisterType<IPrintEngine, AufzeichnendeEngine>();
            AufzeichnendeEngine.Erzeugt.Clear();

            container.Resolve<IDruckService>().Drucken(container.Resolve<IDruckKonfiguration>());

            List<string> texte = AufzeichnendeEngine.Erzeugt.Single().Texte;
            Assert.Contains(texte, t => t.StartsWith("Wechselrichterdaten"));
            // "MPPT 1" nur im Kopf der Tracker-Tabellen, kein Diagrammtitel
            Assert.Equal(texte.Count(t => t.StartsWith("Verschaltungsergebnis")), texte.Count(t => t == "MPPT 1"));
        }

        /// <summary>Eine halbe Seite: 100 mm unterer Rand, die Standorttabelle passt, ihr Hinweis nicht mehr.</summary>
        public class HalbeSeite : KurzeSeite
        {
            public HalbeSeite(IVerwaltungsService p_VerwaltungsService) : base(p_VerwaltungsService, 100) { }
        }

        /// <summary>Der Ergebnisdienst des Moduls, dessen Diagramme misslingen: eine Antwort ohne Erfolg und ohne Bild.</summary>
        public class ErgebnisOhneDiagramme : ErgebnisOhneWpf
        {
            public ErgebnisOhneDiagramme(IUnityContainer p_C, IAntwortHelperService p_A, IVerwaltungsService p_V, IGeneratorOberflaecheService p_G, IStandortService p_S, IEventAggregator p_E)
                : base(p_C, p_A, p_V, p_G, p_S, p_E)
            {
            }

            public override IAntwortObjekt<Image> GetDiagramm(DiagrammArt p_Art, IWechselrichter p_Wr, IPVModul p_Modul, int p_Mpp, int p_Straenge, int p_Module, double p_Breite, double p_Hoehe)
            {
                return m_Antwort.GetAntwortObjekt<Image>(false, null);
            }
        }
    }
}
