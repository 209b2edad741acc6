using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Diagnostics;
namespace Galnelio.WetterdatenSynthese
{
    [DebuggerDisplay("Bezeichnung")]
    public class Truebungszone : IXmlSerializable
    {
        private int m_Nummer;
        public int Nummer
        {
            get { return m_Nummer; }
            set { m_Nummer = value; }
        }

        private string m_Bezeichnung;
        public string Bezeichnung
        {
            get { return m_Bezeichnung; }
            set { m_Bezeichnung = value; }
        }

        private double m_T0;
        public double T0
        {
            get { return m_T0; }
            set { m_T0 = value; }
        }

        private double m_u;
        public double u
        {
            get { return m_u; }
            set { m_u = value; }
        }

        private double m_v;
        public double v
        {
            get { return m_v; }
            set { m_v = value; }
        }

        /// <summary>
        /// The thirteen table entries are numbered 1 to 13, each with the matching Roman-numeral
        /// label. They are shared, mutable instances, so setting a property on one changes what
        /// every lookup below returns.
        /// </summary>
        public static Truebungszone TruebungszoneA = new Truebungszone(1, "I", 3.34, -0.34, 0.090);
        public static Truebungszone TruebungszoneB = new Truebungszone(2, "II", 3.60, -0.60, 0.007);
        public static Truebungszone TruebungszoneC = new Truebungszone(3, "III", 3.31, -0.65, 0.13);
        public static Truebungszone TruebungszoneD = new Truebungszone(4, "IV", 3.65, -0.65, -0.041);
        public static Truebungszone TruebungszoneE = new Truebungszone(5, "V", 3.96, -0.84, -0.009);
        public static Truebungszone TruebungszoneF = new Truebungszone(6, "VI", 3.95, -0.92, 0.033);
        public static Truebungszone TruebungszoneG = new Truebungszone(7, "VII", 3.64, -0.7, 0.116);
        public static Truebungszone TruebungszoneH = new Truebungszone(8, "VIII", 3.9, -0.76, -0.0032);
        public static Truebungszone TruebungszoneI = new Truebungszone(9, "IX", 4.3, -1.03, 0.189);
        public static Truebungszone TruebungszoneJ = new Truebungszone(10, "X", 4.21, -0.93, 0.064);
        public static Truebungszone TruebungszoneK = new Truebungszone(11, "XI", 3.91, -0.65, 0.0318);
        public static Truebungszone TruebungszoneL = new Truebungszone(12, "XII", 3.74, -0.58, -0.04);
        public static Truebungszone TruebungszoneM = new Truebungszone(13, "XIII", 4.72, -1.34, 0.0075);

        /// <summary>
        /// Builds a new array on every call, but fills it with the shared static instances rather
        /// than copies. Entries are in number order, so the index is Nummer minus 1; for example,
        /// index 2 holds zone 3, "III".
        /// </summary>
        public static Truebungszone[] getAlleTruebungszonen()
        {
            Truebungszone[] l_Truebungszonen = new Truebungszone[13];
            l_Truebungszonen[0] = Truebungszone.TruebungszoneA;
            l_Truebungszonen[1] = Truebungszone.TruebungszoneB;
            l_Truebungszonen[2] = Truebungszone.TruebungszoneC;
            l_Truebungszonen[3] = Truebungszone.TruebungszoneD;
            l_Truebungszonen[4] = Truebungszone.TruebungszoneE;
            l_Truebungszonen[5] = Truebungszone.TruebungszoneF;
            l_Truebungszonen[6] = Truebungszone.TruebungszoneG;
            l_Truebungszonen[7] = Truebungszone.TruebungszoneH;
            l_Truebungszonen[8] = Truebungszone.TruebungszoneI;
            l_Truebungszonen[9] = Truebungszone.TruebungszoneJ;
            l_Truebungszonen[10] = Truebungszone.TruebungszoneK;
            l_Truebungszonen[11] = Truebungszone.TruebungszoneL;
            l_Truebungszonen[12] = Truebungszone.TruebungszoneM;

            return l_Truebungszonen;
        }

        /// <summary>
        /// Searches the table linearly and returns the shared static instance itself, not a copy. A
        /// number outside 1..13, such as 0 or 14, finds no entry and yields null.
        /// </summary>
        public static Truebungszone getTruebungszone(int p_TruebungszonenNummer)
        {
            Truebungszone[] l_Truebungszonen = getAlleTruebungszonen();
            Truebungszone l_Truebungszone = null;
            for (int i = 0; i < l_Truebungszonen.Length; i++)
            {
                l_Truebungszone = l_Truebungszonen[i];
                if (l_Truebungszone.Nummer == p_TruebungszonenNummer)
                {
                    return l_Truebungszone;
                }
            }
            return null;
        }

        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(System.Xml.XmlReader reader)
        {
        }

        public void WriteXml(System.Xml.XmlWriter writer)
        {
        }

        /// <summary>
        /// Leaves Nummer at 0, Bezeichnung null and all three coefficients at 0. A public
        /// parameterless constructor is also what XmlSerializer needs to create instances.
        /// </summary>
        public Truebungszone()
        {
        }

        public Truebungszone(int p_Nummer, String p_Bezeichnung, double p_T0, double p_u, double p_v)
        {
            init(p_Nummer, p_Bezeichnung, p_T0, p_u, p_v);
        }

        /// <summary>
        /// Copies the values of the matching table entry into this new object, so the result equals
        /// that entry but is a separate instance. For example, 3 gives "III", 3.31, -0.65, 0.13.
        /// When no entry matches, the fields keep the defaults of the parameterless constructor.
        /// </summary>
        public Truebungszone(int p_Nummer)
        {
            Truebungszone[] l_Truebungszonen = getAlleTruebungszonen();
            Truebungszone l_Truebungszone = null;
            for (int i = 0; i < l_Truebungszonen.Length; i++)
            {
                l_Truebungszone = l_Truebungszonen[i];
                if (l_Truebungszone.Nummer == p_Nummer)
                {
                    init(l_Truebungszone.Nummer, l_Truebungszone.Bezeichnung, l_Truebungszone.T0, l_Truebungszone.u, l_Truebungszone.v);
                    break;
                }
            }
        }

        /// <summary>
        /// Public and overwrites all five values at once, so it can also reset an existing instance
        /// in place.
        /// </summary>
        public void init(int p_Nummer, String p_Bezeichnung, double p_T0, double p_u, double p_v)
        {
            this.Nummer = p_Nummer;
            this.Bezeichnung = p_Bezeichnung;
            this.T0 = p_T0;
            this.u = p_u;
            this.v = p_v;
        }

        /// <summary>
        /// Builds the copy from the backing fields. The result compares equal to this instance
        /// under == but is a different reference.
        /// </summary>
        public Truebungszone Copy()
        {
            return new Truebungszone(m_Nummer, m_Bezeichnung, m_T0, m_u, m_v);
        }

        public bool Equals(Truebungszone p_obj)
        {
            return Truebungszone.Equals(this, p_obj);
        }

        /// <summary>
        /// The casts to object make the null checks use reference comparison. Without them, p_objA
        /// == null would call the overloaded == below, which calls this method again and recurses
        /// without end. Both null counts as equal, and exactly one null counts as unequal.
        /// Otherwise all five fields must match: the label is compared by string value and the
        /// coefficients by exact double equality. A zone 3 with a changed u is therefore not equal
        /// to TruebungszoneC.
        /// </summary>
        public static bool Equals(Truebungszone p_objA, Truebungszone p_objB)
        {
            if ((object)p_objA == null && (object)p_objB == null)
            {
                return true;
            }
            else if ((object)p_objA != null && (object)p_objB == null)
            {
                return false;
            }
            else if ((object)p_objA == null && (object)p_objB != null)
            {
                return false;
            }
            else if (p_objA.m_Nummer != p_objB.m_Nummer)
            {
                return false;
            }
            else if (p_objA.m_Bezeichnung != p_objB.m_Bezeichnung)
            {
                return false;
            }
            else if (p_objA.m_T0 != p_objB.m_T0)
            {
                return false;
            }
            else if (p_objA.m_u != p_objB.m_u)
            {
                return false;
            }
            else if (p_objA.m_v != p_objB.m_v)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Compares only the number and ignores the label and coefficients. A null zone never
        /// equals any number.
        /// </summary>
        public static bool Equals(Truebungszone p_obj, int p_TruebungszoneNummer)
        {
            return ((object)p_obj != null && p_obj.Nummer == p_TruebungszoneNummer);
        }

        public static bool operator ==(Truebungszone p_objA, Truebungszone p_objB)
        {
            return Truebungszone.Equals(p_objA, p_objB);
        }

        public static bool operator !=(Truebungszone p_objA, Truebungszone p_objB)
        {
            return !Truebungszone.Equals(p_objA, p_objB);
        }

        /// <summary>
        /// Unlike zone-to-zone ==, comparing with an int checks only Nummer. So TruebungszoneC == 3
        /// stays true even after its coefficients are changed.
        /// </summary>
        public static bool operator ==(Truebungszone p_obj, int p_TruebungszoneNummer)
        {
            return Truebungszone.Equals(p_obj, p_TruebungszoneNummer);
        }

        public static bool operator !=(Truebungszone p_obj, int p_TruebungszoneNummer)
        {
            return !Truebungszone.Equals(p_obj, p_TruebungszoneNummer);
        }

        /// <summary>
        /// Mirrors the overload above so that the int can stand on the left, as in 3 == zone.
        /// </summary>
        public static bool operator ==(int p_TruebungszoneNummer, Truebungszone p_obj)
        {
            return Truebungszone.Equals(p_obj, p_TruebungszoneNummer);
        }

        public static bool operator !=(int p_TruebungszoneNummer, Truebungszone p_obj)
        {
            return !Truebungszone.Equals(p_obj, p_TruebungszoneNummer);
        }

        /// <summary>
        /// Returns the label, which is null for an instance made with the parameterless constructor
        /// or with an unmatched number.
        /// </summary>
        public override string ToString()
        {
            return this.Bezeichnung;
        }

        /// <summary>
        /// Hashing on the number alone agrees with Equals, because zones that are equal under
        /// Equals always share their number. Zones that differ only in their coefficients land in
        /// the same hash bucket.
        /// </summary>
        public override int GetHashCode()
        {
            return this.m_Nummer;
        }

        /// <summary>
        /// Any argument that is not a Truebungszone becomes null through the as cast. Since this is
        /// never null, such a comparison returns false.
        /// </summary>
        public override bool Equals(object obj)
        {
            return Truebungszone.Equals(this, obj as Truebungszone);
        }
    }
}
