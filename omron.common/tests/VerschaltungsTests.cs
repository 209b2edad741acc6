/*
 * Wraps catalogue articles in VerschaltungsPvModul and VerschaltungsWechselrichter and checks them
 * through IPVModul and IWechselrichter. The checks cover data-sheet values, temperature and
 * irradiance corrections of the module, the combined and per-tracker limits of the inverter, and
 * an XML round trip. Modul and Wr build new articles on every call, from values made with W and E.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Galnelio.Artikel;
using Galnelio.Artikel.Data;
using Galnelio.Artikel.PVM.Data;
using Galnelio.Artikel.WR.Data;
using Galnelio.Common.Data;
using Galnelio.Interface.Elektrik;
using Galnelio.Typ;
using Xunit;

namespace omron.common.Tests
{
    /// <summary>The catalogue articles wrapped as the design and the results page use them.</summary>
    public class VerschaltungsTests
    {
        static WertMitEinheit W(double p_Wert, Unit p_Einheit) { return new WertMitEinheit(p_Wert, p_Einheit); }

        /// <summary>
        /// Builds a rated value and an initial value that share one unit and one temperature
        /// coefficient. Getters asked for initial values return the second one, for example Uoc
        /// 38.3 instead of 37.6.
        /// </summary>
        static Elektrisch E(double p_Wert, double p_Tk, double p_Initial, Unit p_Einheit)
        {
            return new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(W(p_Wert, p_Einheit), null), new Temperaturkoeffizient(p_Tk)),
                                  new TechnischerWertMitTK(new TechnischerWert(W(p_Initial, p_Einheit), null), new Temperaturkoeffizient(p_Tk)));
        }

        static PVModul Modul()
        {
            PVModul m = new PVModul();
            m.Artikelnummer = new Artikelnummer("A-250", "", "", "");
            m.Hersteller = new Hersteller("H1", "Hersteller 1");
            m.Pmpp = E(250, -1.1, 262, Unit.WATT);
            m.Umpp = E(30.4, -0.12, 31.0, Unit.VOLT);
            m.Impp = E(8.24, 0.004, 8.45, Unit.AMPERE);
            m.Uoc = E(37.6, -0.122, 38.3, Unit.VOLT);
            m.Isc = E(8.75, 0.0045, 8.9, Unit.AMPERE);
            // The 60 cells in series come back as ZellenInReihe.
            m.Zelle = new Zelle(new ModelParameter { InReihe = W(60, Unit.STUECK) }, Zellen.POLYKRISTALLIEN, Zellenmaterial.SILIZIUM);
            return m;
        }

        static Wechselrichter Wr()
        {
            Wechselrichter wr = new Wechselrichter();
            wr.Artikelnummer = new Artikelnummer("W-5000", "", "", "");
            wr.Hersteller = new Hersteller("H2", "Hersteller 2");
            wr.Mppt = new MppTList
            {
                new MppTracker(2, new UMPPBereich(W(150, Unit.VOLT), W(800, Unit.VOLT)), W(11, Unit.AMPERE), null, W(1000, Unit.VOLT), W(3000, Unit.WATT), null, null, true, true),
                new MppTracker(1, new UMPPBereich(W(200, Unit.VOLT), W(750, Unit.VOLT)), W(10, Unit.AMPERE), null, W(950, Unit.VOLT), W(2500, Unit.WATT), null, null, false, true)
            };
            wr.PMax = W(5100, Unit.WATT);
            return wr;
        }

        [Fact]
        public void PvModul_StcWerteUndTemperaturkorrigierteSpannungen()
        {
            IPVModul modul = new VerschaltungsPvModul(Modul());

            Assert.Equal(250m, modul.Pmpp_W);
            Assert.Equal("A-250", modul.Artikelnummer);
            Assert.Equal(60, modul.ZellenInReihe);
            // At STC the data sheet values come back; cold raises and heat lowers the voltage by TK per kelvin.
            Assert.Equal(30.4, (double)modul.getUmpp_V(25, 1000), 6);
            // At −10 °C, which is 35 K below 25 °C, Uoc rises by 0.122 × 35 to 41.87 V.
            Assert.Equal(37.6 + 0.122 * 35, (double)modul.getUoc_V(-10, 1000), 6);
            // At 70 °C, which is 45 K above 25 °C, Umpp falls to 30.4 − 5.4 = 25.0 V.
            Assert.Equal(30.4 - 0.12 * 45, (double)modul.getUmpp_V(70, 1000), 6);
            // Less light: current in proportion, open-circuit voltage slightly lower.
            Assert.Equal(8.24 / 2, (double)modul.getIMpp_A(25, 500), 6);
            Assert.InRange((double)modul.getUoc_V(25, 200), 30.0, 37.5);
            // The initial (light-soaking) values take the place of the static ones when asked for.
            Assert.Equal(38.3, (double)modul.getUoc_V(25, 1000, true), 6);
        }

        [Fact]
        public void Wechselrichter_MppBereichUndGrenzen()
        {
            IWechselrichter wr = new VerschaltungsWechselrichter(Wr());

            // The minimum comes from the first tracker's 150 V, while the second has 200 V.
            Assert.Equal(150m, wr.UmppMin_V);
            Assert.Equal(800m, wr.UmppMax_V);
            // This is the larger of the two trackers' 1000 V and 950 V.
            Assert.Equal(1000m, wr.UdcMax_V);
            Assert.Equal(2, wr.AnzahlMppTracker);
            Assert.Equal(3, wr.getAnzahlAnschlussklemmen());
            // Index 1 is the second tracker with 10 A, so the index is zero-based.
            Assert.Equal(10m, wr.getIdcMax_A(1));
            // For an index past the last tracker, 0 is expected rather than an exception.
            Assert.Equal(0m, wr.getIdcMax_A(2));
            Assert.Equal(2500m, wr.ListMPPTracker[1].PdcMax_W);
            Assert.Equal(5100m, wr.PdcNenn_W);
        }

        [Fact]
        public void XmlImProjekt_HinUndZurueck()
        {
            // As the design writes its module (element with the type name, then the wrapper's own XML) and as the
            // project writes its inverters (XmlSerializer of the runtime type).
            StringWriter text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text))
            {
                VerschaltungsPvModul modul = new VerschaltungsPvModul(Modul());
                writer.WriteStartElement("Projekt");
                writer.WriteStartElement("PVModul");
                // The assembly-qualified name lets the reader rebuild the wrapper with
                // Type.GetType and Activator.CreateInstance, which needs a parameterless
                // constructor.
                writer.WriteAttributeString("typ", modul.GetType().AssemblyQualifiedName);
                modul.WriteXml(writer);
                writer.WriteEndElement();
                object wr = new VerschaltungsWechselrichter(Wr());
                new XmlSerializer(wr.GetType()).Serialize(writer, wr);
                writer.WriteEndElement();
            }

            using (XmlReader reader = XmlReader.Create(new StringReader(text.ToString())))
            {
                reader.MoveToContent();
                reader.ReadStartElement("Projekt");
                reader.MoveToContent();
                // The attribute is read while the reader still stands on the PVModul start
                // element, before ReadXml consumes it.
                System.Type typ = System.Type.GetType(reader.GetAttribute("typ"));
                IPVModul modul = (IPVModul)System.Activator.CreateInstance(typ);
                ((IXmlSerializable)modul).ReadXml(reader);
                reader.MoveToContent();
                // This deserializes with the concrete wrapper type, the same type it was written
                // with.
                IWechselrichter wr = (IWechselrichter)new XmlSerializer(typeof(VerschaltungsWechselrichter)).Deserialize(reader);

                Assert.Equal("Hersteller 1", modul.Hersteller);
                Assert.Equal(37.6m, modul.Uoc_V);
                Assert.Equal(-0.122m, modul.TK_Uoc_VproK);
                Assert.Equal("W-5000", wr.Artikelnummer);
                Assert.Equal(2500m, wr.getPdcMax_W(1));
                Assert.Equal(800m, wr.UmppMax_V);
                // Ending on Projekt's end element shows that ReadXml and Deserialize each consumed
                // exactly their own element.
                Assert.Equal(XmlNodeType.EndElement, reader.NodeType);
            }
        }
    }
}
