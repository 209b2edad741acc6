using omron.contracts.antwort;
using System.Collections.Generic;

namespace omron.verwaltung.antwort
{
    /// <summary>
    /// Klasse zum Halten von Informationen über das Ergebnis einer Operation.
    /// </summary>
    public class AntwortObjekt : IAntwortObjekt
    {
        /// <summary>
        /// Zeigt an, ob die Operation erfolgreich war.
        /// </summary>
        public bool Erfolgreich { get; set; }

        /// <summary>
        /// Created up front so callers can add messages right after construction. Assigning null
        /// through the setter makes a later Nachrichten.Add throw.
        /// </summary>
        private List<INachricht> m_Nachrichten = new List<INachricht>();

        /// <summary>
        /// Ruft alle Nachrichten zur Operation ab.
        /// </summary>
        public List<INachricht> Nachrichten
        {
            get { return m_Nachrichten; }
            set { m_Nachrichten = value; }
        }
    }
}
