using omron.contracts.antwort;

namespace omron.verwaltung.antwort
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
