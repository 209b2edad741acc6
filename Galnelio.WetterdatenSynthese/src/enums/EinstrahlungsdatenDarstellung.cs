namespace Galnelio.WetterdatenSynthese.enums
{
    /// <summary>
    /// Definition der Einstrahlungsdarstellung.
    /// </summary>
    public enum EinstrahlungsdatenDarstellung
    {
        /// <summary>
        /// Ausgabe der Einstrahlung als Haeufigkeitswert.
        /// </summary>
        Haeufigkeit,

        /// <summary>
        /// Ausgabe als Zeitschritte.
        /// </summary>
        Zeitschritte
    }
}
