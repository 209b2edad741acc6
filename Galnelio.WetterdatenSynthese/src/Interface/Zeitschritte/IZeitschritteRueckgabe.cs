namespace Galnelio.WetterdatenSynthese.Interface.Zeitschritte
{
    /// <summary>
    /// Die Rückgabe der Zeitschritte.
    /// </summary>
    public interface IZeitschritteRueckgabe : IRueckgabe
    {
        /// <summary>
        /// The reflektierte Werte.
        /// </summary>
        double[] RefkletiertSchiefeEbende { get; set; }

        /// <summary>
        ///  Die diffusen Werte.
        /// </summary>
        double[] DiffusSchiefeEbende { get; set; }

        /// <summary>
        /// Die Gesamtwerte.
        /// </summary>
        double[] GesamtSchiefeEbende { get; set; }

        /// <summary>
        /// Der Spitzenwert.
        /// </summary>
        double MaximalerPeak { get; set; }
    }
}
