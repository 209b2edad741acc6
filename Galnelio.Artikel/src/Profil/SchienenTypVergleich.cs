using System;

namespace Galnelio.Artikel.Profil
{
    /// <summary>
    ///   Schienentyp: Sortierung
    /// </summary>
    public partial class Schienentyp
    {
        /// <summary>
        ///   Vergleicht nach dem Primaerschluessel (ordinal), wie Equals(Schienentyp); ohne Schluessel zuerst.
        /// </summary>
        /// <param name="other">Anderer Schienentyp</param>
        /// <returns>kleiner, gleich oder größer 0</returns>
        public int CompareTo(Schienentyp other)
        {
            if ((Object)other == null)
                return 1;
            string lA = Primaerschluessel == null ? null : Primaerschluessel.Wert;
            string lB = other.Primaerschluessel == null ? null : other.Primaerschluessel.Wert;
            return String.CompareOrdinal(lA, lB);
        }
    }
}
