using Omron.Contracts.Antwort;

namespace Omron.Verwaltung.Antwort
{
    /// <summary>
    /// Klasse zum Halten von Informationen über das Ergebnis einer Operation.
    /// </summary>
    /// <typeparam name="T">Der Rückgabetyp.</typeparam>
    public class AntwortObjekt<T> : AntwortObjekt, IAntwortObjekt<T>
    {
        /// <summary>
        /// Ruft bzw. setzt das Objekt mit den Ergebnisdaten.
        /// </summary>
        public T Daten{get;set;}
    }
}
