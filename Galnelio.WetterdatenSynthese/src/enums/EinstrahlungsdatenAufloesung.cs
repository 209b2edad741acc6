namespace Galnelio.WetterdatenSynthese.enums
{
    /// <summary>
    /// Definition der Einstrahlungsgranularitaet.
    /// </summary>
    public enum EinstrahlungsdatenAufloesung
    {
        /// <summary>
        /// Ausgabe der Einstrahlungsdaten in der Stundenaufloesung.
        /// </summary>
        Stunden,

        /// <summary>
        /// Ausgabe der Einstrahlungsdaten in der Minutenaufloesung.
        /// </summary>
        Minuten
    }
}
