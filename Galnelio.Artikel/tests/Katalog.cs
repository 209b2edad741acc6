/*
 * Builds fixed test articles with every nested part filled: Modul returns a PV module and
 * Wechselrichter an inverter, and both fill their shared base data through Basis. The id goes into
 * the primary key, the article number and the maker, so calls with different ids give unequal
 * articles. W and Tk only shorten the construction of measured values.
 */
using Galnelio.Artikel.Data;
using Galnelio.Artikel.PVM.Data;
using Galnelio.Artikel.WR.Data;
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Typ;
using CultureInfo = Galnelio.Common.Data.CultureInfo;

namespace Galnelio.Artikel.Tests
{
    /// <summary>Catalogue articles with every nested part filled, as the catalogue files carry them.</summary>
    static class Katalog
    {
        static WertMitEinheit W(double p_Wert, Unit p_Einheit) { return new WertMitEinheit(p_Wert, p_Einheit); }

        static TechnischerWertMitTK Tk(double p_Wert, Unit p_Einheit, double p_Tk)
        {
            // Wraps a value with tolerances of 3 % and 0 % and the given temperature coefficient.
            // For example, Tk(250, Unit.WATT, -1.1) gives 250 W with those tolerances and a
            // coefficient of -1.1.
            return new TechnischerWertMitTK(new TechnischerWert(W(p_Wert, p_Einheit), new Toleranz(W(3, Unit.PROZENT), W(0, Unit.PROZENT))), new Temperaturkoeffizient(p_Tk));
        }

        /// <summary>
        /// Overwrites the base data of an article that already exists, including a fresh Container
        /// table, so any container entry added before this call would be lost.
        /// </summary>
        static void Basis(BasisArtikel p_Artikel, int p_Id, string p_Nummer, string p_Name)
        {
            p_Artikel.ID = new PrimaerSchluesselInteger(p_Id);
            p_Artikel.Version = new Version(false);
            p_Artikel.ArtikelVerwendbarkeit = ArtikelVerwendbarkeit.ALLGEMEIN;
            // For id 1 and number A-10001-1 this gives the numbers A-10001-1, K-A-10001-1, B-1 and
            // 2.
            p_Artikel.Artikelnummer = new Artikelnummer(p_Nummer, "K-" + p_Nummer, "B-" + p_Id, "2");
            p_Artikel.Hersteller = new Hersteller("H" + p_Id, "Hersteller " + p_Id);
            p_Artikel.Verpackungseinheit = new VerpackungseinheitList { new Verpackungseinheit(new Preis(199.5, "EUR"), 1, Unit.STUECK) };
            MehrsprachlicherText name = new MehrsprachlicherText();
            // Each name is stored twice, with a (de) and an (en) suffix, so a test can tell which
            // culture a lookup found.
            name.Add(new CultureInfo("de-DE"), p_Name + " (de)");
            name.Add(new CultureInfo("en-GB"), p_Name + " (en)");
            p_Artikel.Beschreibung = new BeschreibungsList();
            p_Artikel.Beschreibung.Add(Beschreibungsart.BEZEICHNUNG, name);
            p_Artikel.Laenderfreigabe = new LaenderfreigabeDictionary();
            // One entry is released with an empty number list, and the other is not released and
            // carries one number, so the table holds both cases.
            p_Artikel.Laenderfreigabe.Add(new CultureInfo("10004"), new Freigabe(true, new ArtikelnummerList()));
            p_Artikel.Laenderfreigabe.Add(new CultureInfo("10005"), new Freigabe(false, new ArtikelnummerList { new Artikelnummer("X1", "", "", "") }));
            p_Artikel.Sortierung = new SortierungsDictionary();
            p_Artikel.Sortierung.Add(Sortierart.KATALOG, new Position(7));
            p_Artikel.Image = new Bild("bilder/" + p_Nummer + ".png");
            p_Artikel.Gewicht = new Gewicht(W(18.5, Unit.KILOGRAMM));
            p_Artikel.Container = new ContainerDictionary();
            p_Artikel.Container.Add("Datenblattlink", new Container("http://datenblatt.example/" + p_Nummer));
        }

        public static PVModul Modul(int p_Id)
        {
            PVModul m = new PVModul();
            Basis(m, p_Id, "A-10001-" + p_Id, "Modul 250");
            m.Artikelgruppe = new Artikelgruppe(new MehrsprachlicherText(), ArtikelGruppe.PVMODUL);
            m.Pmpp = new Elektrisch(Tk(250, Unit.WATT, -1.1), Tk(255, Unit.WATT, -1.1));
            m.Umpp = new Elektrisch(Tk(30.4, Unit.VOLT, -0.12), Tk(30.9, Unit.VOLT, -0.12));
            m.Impp = new Elektrisch(Tk(8.24, Unit.AMPERE, 0.004), Tk(8.3, Unit.AMPERE, 0.004));
            m.Uoc = new Elektrisch(Tk(37.6, Unit.VOLT, -0.122), Tk(38, Unit.VOLT, -0.122));
            m.Isc = new Elektrisch(Tk(8.75, Unit.AMPERE, 0.0045), Tk(8.8, Unit.AMPERE, 0.0045));
            m.Abmessung = new Abmessung(W(1.65, Unit.METER), W(0.992, Unit.METER), W(0.04, Unit.METER));
            m.Zelle = new Zelle(new ModelParameter(W(60, Unit.STUECK), W(0.5, Unit.VOLT), W(1.12, Unit.VOLT), W(300, Unit.OHM), W(0.3, Unit.OHM), W(0.2, Unit.OHM), W(0.5, Unit.OHM), W(0.45, Unit.OHM), W(0.4, Unit.OHM), W(0.38, Unit.OHM)), Zellen.POLYKRISTALLIEN, Zellenmaterial.SILIZIUM);
            m.Anschlusskabel = new Anschlusskabel(W(1, Unit.METER), Anschluss.MC4);
            m.Rahmen = new Rahmen(PVModulrahmen.GERAHMT);
            m.Wirkungsgrad = new Wirkungsgrad(W(15.3, Unit.PROZENT));
            m.ElektrischeBelastbarkeit = new ElektrischeBelastbarkeit { MaxSystemspannung = W(1000, Unit.VOLT), MaxRueckstrom = W(15, Unit.AMPERE) };
            // The module's ZulaessigesPotenzial comes from PVM.Data and takes four flags, unlike
            // the three-flag type the inverter uses.
            m.ZulaessigesPotenzial = new PVM.Data.ZulaessigesPotenzial(true, false, true, false);
            return m;
        }

        /// <summary>
        /// Each call builds a new connection, MC4 with cross-sections from 2.5 to 6, so the DC
        /// connection and the optional DC connection never share one instance.
        /// </summary>
        static Wechselrichter.Anschluss DC() { return new Wechselrichter.Anschluss(Anschluss.MC4, new WertMitEinheit(2.5), new WertMitEinheit(6)); }

        static ZusatzArtikelDictionary Kombination()
        {
            // A bare BasisArtikel with only id 900 and a number serves as the key, mapped to the
            // count 2 that the XML test reads back.
            BasisArtikel schalter = new BasisArtikel { ID = new PrimaerSchluesselInteger(900), Artikelnummer = new Artikelnummer("F-1", "", "", "") };
            ZusatzArtikelDictionary kombination = new ZusatzArtikelDictionary();
            kombination.Add(schalter, 2);
            return kombination;
        }

        public static Wechselrichter Wechselrichter(int p_Id, int p_Mppt)
        {
            MppTList trackers = new MppTList();
            // Builds one tracker per requested MPPT. The lower MPP voltage rises by one volt per
            // index, so three trackers get 150, 151 and 152 V, and only the first has its i == 0
            // flag set.
            for (int i = 0; i < p_Mppt; i++)
            {
                trackers.Add(new MppTracker(2, new UMPPBereich(W(150 + i, Unit.VOLT), W(800, Unit.VOLT)), W(11, Unit.AMPERE), W(11, Unit.AMPERE), W(1000, Unit.VOLT), W(3000, Unit.WATT), W(50, Unit.WATT), W(2500, Unit.WATT), i == 0, true));
            }
            WirkungsgradkurveListe kurven = new WirkungsgradkurveListe { new Wirkungsgradkurve(W(400, Unit.VOLT), new PunktListe { new Punkt(0.1, 0.92), new Punkt(0.5, 0.965), new Punkt(1, 0.96) }) };
            // The inverter's ZulaessigesPotenzial permits only negative potential, since its
            // constructor takes the flags in the order positive, negative, alternating.
            Wechselrichter wr = new Wechselrichter(3, p_Mppt, true, true, DC(), DC(), new Wechselrichter.Anschluss(Anschluss.KLEMME, new WertMitEinheit(1.5), new WertMitEinheit(6)), W(3, Unit.WATT), trackers,
                W(5000, Unit.WATT), W(5000, Unit.WATT), W(5200, Unit.WATT), W(50, Unit.WATT), kurven, W(96.5, Unit.PROZENT), W(97.1, Unit.PROZENT),
                new Verluste(W(8, Unit.WATT), W(0.5, Unit.WATT), W(20, Unit.WATT)), WechselrichterTechnologie.TRAFOLOS, WechselrichterSerie.STANDARD, AuslegungArt.STANDARD,
                new Sicherung(W(16, Unit.AMPERE)), new BlindleistungsKoeefizient(W(0.9, Unit.UNBEKANNT), W(0.9, Unit.UNBEKANNT)),
                new EVUAntrag(3, W(5000, Unit.VOLTAMPERE), Entscheidung.JA, Entscheidung.NEIN, Entscheidung.JA), new Aufstellort(65), Kombination(),
                new WR.Data.ZulaessigesPotenzial(false, true, false));
            // Basis runs after the constructor and replaces Container, so the container entry
            // below must come after this call.
            Basis(wr, p_Id, "W-20001-" + p_Id, "WR 5000");
            wr.Artikelgruppe = new Artikelgruppe(new MehrsprachlicherText(), ArtikelGruppe.WECHSELRICHTER);
            wr.Container.Add("ObereOrangeGrenzeMinimaleMPPSpannung", new Container("245.5"));
            // The XML test reads UNenn back as 400 V, and the copy test checks the IDCMax of 22 A
            // set below.
            wr.UAC = new Ausgangsspannung(W(400, Unit.VOLT), W(320, Unit.VOLT), W(480, Unit.VOLT));
            wr.Abmessung = new Abmessung(W(0.6, Unit.METER), W(0.5, Unit.METER), W(0.2, Unit.METER));
            wr.IDCMax = W(22, Unit.AMPERE);
            return wr;
        }
    }
}
