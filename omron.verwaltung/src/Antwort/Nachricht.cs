using Microsoft.Practices.Prism.Logging;
using omron.contracts.antwort;
using System;

namespace omron.verwaltung.antwort
{
    /// <summary>
    /// Eine Nachricht zum Ergebnis einer Operation.
    /// </summary>
    public class Nachricht : INachricht
    {
        /// <summary>
        /// Erzeugt eine Nachricht vom Typ Exception aus einer Exception.
        /// </summary>
        /// <param name="p_Ex">Die aufgetretene Exception.</param>
        public Nachricht(Exception p_Ex)
        {
            // Typ is fixed to Exception here. Nummer stays 0 in both exception constructors.
            Typ = Category.Exception;
            // p_Ex must not be null. TextKurz holds only Message, while TextLang holds ToString,
            // which adds the type, stack trace and inner exceptions.
            TextKurz = p_Ex.Message;
            TextLang = p_Ex.ToString();
        }

        /// <summary>
        /// Erzeugt eine Nachricht des angegebenen Typs aus einer Exception.
        /// </summary>
        /// <param name="p_Ex">Die aufgetretene Exception.</param>
        /// <param name="p_EventType">Der Typ der Nachricht.</param>
        public Nachricht(Exception p_Ex, Category p_EventType)
        {
            // Same texts as above, but the caller picks the category.
            Typ = p_EventType;
            TextKurz = p_Ex.Message;
            TextLang = p_Ex.ToString();
        }

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public Nachricht()
        {
        }

        /// <summary>
        /// Ruft bzw. setzt den Typ der Nachricht.
        /// </summary>
        public Category Typ { get; set; }

        /// <summary>
        /// Ruft bzw. setzt den Kurztext der Nachricht.
        /// </summary>
        public string TextKurz { get; set; }

        /// <summary>
        /// Ruft bzw. setzt den ausführlichen Text der Nachricht.
        /// </summary>
        public string TextLang { get; set; }

        /// <summary>
        /// Ruft bzw. setzt die Nummer der Nachricht.
        /// </summary>
        public int Nummer { get; set; }
    }
}
