namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Definition der Rohdaten.
    /// </summary>
    public interface IRohdaten
    {
        /// <summary>
        /// Längengrad.
        /// </summary>
        double Laengengrad { get; set; }

        /// <summary>
        ///  Breitengrad.
        /// </summary>
        double Breitengrad { get; set; }

        /// <summary>
        /// Die Einstrahlungsdaten.
        /// </summary>
        double[] Einstrahlungsdaten { get; set; }

        /// <summary>
        /// Die Temperatur.
        /// </summary>
        double[] Temperaturwerte { get; set; }
    }
}
