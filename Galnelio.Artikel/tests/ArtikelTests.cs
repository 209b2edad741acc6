/*
 * Tests that catalogue articles survive a round trip. One test writes a module list through the
 * shared Serialisierer with encryption and compression, one sends an inverter list through
 * XmlSerializer, and one checks Copy, Clone and the copy constructors. The fixtures come from
 * Katalog, so each expected number in the asserts, such as 22 A or 1000 V, is a value set there.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Galnelio.Common.Data;
using Galnelio.Typ;
using Xunit;
using CultureInfo = Galnelio.Common.Data.CultureInfo;

namespace Galnelio.Artikel.Tests
{
    public class ArtikelTests
    {
        // An article list written compressed and encrypted is read back equal; other settings cannot read it.
        [Fact]
        public void Serialisierer_VerschluesseltUndKomprimiert_LiestDieListeGleichZurueck()
        {
            List<PVModul> liste = new List<PVModul> { Katalog.Modul(1), Katalog.Modul(2) };
            string datei = Path.GetTempFileName();
            Einstellungen einstellungen = Einstellungen.Verschluesselt | Einstellungen.Komprimiert;

            Assert.True(Serialisierer.Current.Serialize(liste, datei, einstellungen));
            // Plain XML would start with '<', so any other first byte shows the file was not
            // written as readable text.
            Assert.NotEqual((byte)'<', File.ReadAllBytes(datei)[0]);
            Assert.Equal(liste, (List<PVModul>)Serialisierer.Current.Deserialize(datei, typeof(List<PVModul>), einstellungen));
            // Reading with compression alone, without the encryption flag, must give null rather
            // than a list or an exception.
            Assert.Null(Serialisierer.Current.Deserialize(datei, typeof(List<PVModul>), Einstellungen.Komprimiert));
            File.Delete(datei);
        }

        // Catalogue read by omron.verwaltung/omron.wechselrichter/omron.ergebnis: every nested value survives XML, dictionaries are found again by key.
        [Fact]
        public void Wechselrichterkatalog_NachXml_GleichUndNachSchluesselLesbar()
        {
            List<Wechselrichter> liste = new List<Wechselrichter> { Katalog.Wechselrichter(1, 1), Katalog.Wechselrichter(2, 3) };
            XmlSerializer serializer = new XmlSerializer(typeof(List<Wechselrichter>));
            StringWriter xml = new StringWriter();
            serializer.Serialize(xml, liste);
            List<Wechselrichter> gelesen = (List<Wechselrichter>)serializer.Deserialize(new StringReader(xml.ToString()));

            Assert.Equal(liste, gelesen);
            // The lookups below run on the read-back copy, so they show that keyed entries are
            // restored from XML and not only that the lists compare equal as a whole.
            Wechselrichter wr = gelesen[1];
            Assert.Equal("245.5", wr.Container["ObereOrangeGrenzeMinimaleMPPSpannung"].Value.ToString());
            Assert.True(wr.Laenderfreigabe.GetFreigabe(new CultureInfo("10004")).Freigegeben);
            Assert.Equal("WR 5000 (en)", wr.Beschreibung[Beschreibungsart.BEZEICHNUNG][new CultureInfo("en-gb")]);
            // The catalogue stored these texts only under de-DE and en-GB, so these asserts expect
            // a lookup with a differently cased culture, or one with a different region, to find
            // them.
            Assert.Equal("WR 5000 (de)", wr.Beschreibung[Beschreibungsart.BEZEICHNUNG][new CultureInfo("de-CH")]);
            // The key comes from the original list and is looked up in the read-back table, so
            // this passes only if a deserialised BasisArtikel key is found as equal to a different
            // instance.
            Assert.Equal(2, wr.Artikelkombination[FirstKey(liste[1])]);
            Assert.Equal(new WertMitEinheit(400, Unit.VOLT), wr.UAC.UNenn);

            // The second inverter has three trackers, so index 2 is the third one, built with 152
            // V. Setting its lower MPP voltage to 1 V on the read copy must make it unequal to the
            // source.
            wr.Mppt[2].MPPBereich.UmppMin.Wert = 1;
            Assert.NotEqual(liste[1], wr);
        }

        /// <summary>
        /// Returns the first key that the enumeration yields, or null for an empty table. The
        /// fixture combination holds exactly one key, so the enumeration order does not matter.
        /// </summary>
        static BasisArtikel FirstKey(Wechselrichter p_Wr)
        {
            foreach (BasisArtikel key in p_Wr.Artikelkombination.Liste.Keys) return key;
            return null;
        }

        // Copies used by omron.verwaltung/omron.wechselrichter, and a rail's copy: equal to the original, with base data, own frame and limits, and unequal when a compared part differs.
        [Fact]
        public void Kopie_VonModulUndWechselrichter_GleichVollstaendigUndUnabhaengig()
        {
            Wechselrichter wr = Katalog.Wechselrichter(1, 2);
            Wechselrichter wrKopie = wr.Copy();
            Assert.Equal(wr, wrKopie);
            Assert.Equal("W-20001-1", wrKopie.Artikelnummer.ArtikelnummerSolS);
            Assert.Equal(wr.UAC, wrKopie.UAC);
            Assert.Equal(22, wrKopie.IDCMax.Wert);

            PVModul modul = Katalog.Modul(1);
            PVModul modulKopie = (PVModul)((System.ICloneable)modul).Clone();
            Assert.Equal(modul, modulKopie);
            // Changing the clone's frame type must leave the original framed, which shows the
            // frame object is not shared.
            modulKopie.Rahmen.Typ = PVModulrahmen.RAHMENLOS;
            Assert.Equal(PVModulrahmen.GERAHMT, modul.Rahmen.Typ);
            modulKopie = modul.Copy();
            // A changed width alone must make the modules unequal, so the dimensions take part in
            // module equality.
            modulKopie.Abmessung.Breite.Wert = 1.0;
            Assert.NotEqual(modul, modulKopie);
            modulKopie.ElektrischeBelastbarkeit.MaxSystemspannung.Wert = 1.0;
            Assert.Equal(1000, modul.ElektrischeBelastbarkeit.MaxSystemspannung.Wert);

            Profil.Einlegeschienentyp schiene = new Profil.Einlegeschienentyp();
            Profil.Einlegeschienentyp schieneKopie = new Profil.Einlegeschienentyp(schiene);
            Assert.True(schiene == schieneKopie);
            schieneKopie.Kabelkanal = true;
            Assert.False(schiene == schieneKopie);
            schieneKopie = (Profil.Einlegeschienentyp)((System.ICloneable)schiene).Clone();
            Assert.True(schiene == schieneKopie);
            schieneKopie.MaximaleModuldicke = new WertMitEinheit(40, Unit.MILLIMETER);
            // The comparison through the primary-key interface's IEquatable must also see the
            // changed maximum module thickness.
            Assert.False(((System.IEquatable<Galnelio.Common.Interface.IPrimaerschluesselObjekt>)schiene).Equals(schieneKopie));
        }
    }
}
