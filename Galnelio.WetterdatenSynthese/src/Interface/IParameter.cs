using Galnelio.WetterdatenSynthese.Data;
namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Parameter Interface.
    /// </summary>
    public interface IParameter
    {
        /// <summary>
        ///  Ausrichtung.
        /// </summary>
        double Ausrichtung { get; set; }

        /// <summary>
        /// Neigung.
        /// </summary>
        double Neigung { get; set; }

        /// <summary>
        /// Höhe über/unter NN.
        /// </summary>
        double HoeheUeberNormalNull { get; set; }

        /// <summary>
        ///  Zeitzone.
        /// </summary>
        double Zeitzone { get; set; }

        /// <summary>
        /// Temperaturzone.
        /// </summary>
        int Temperaturzone { get; set; }

        /// <summary>
        /// Trübungszone.
        /// </summary>
        Truebungszone Truebungszone { get; set; }

        /// <summary>
        /// Die Trübung der Atmoshäre.
        /// </summary>
        FourierKoeffizienten TruebungFourier { get; set; }

        /// <summary>
        /// Ground reflectance used for the reflected share of irradiance on the tilted plane; it is
        /// a plain double here, so nothing in this contract limits its range or requires a value
        /// other than zero.
        /// </summary>
        double Albedo { get; set; }

        /// <summary>
        /// Initialisieren der Zufallszahlen.
        /// </summary>
        int Zufallszahleninitialisierung { get; set; }
    }
}
