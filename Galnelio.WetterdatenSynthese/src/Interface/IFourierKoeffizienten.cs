using System;

namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Koeffizienten des Beschreibungsfunktion nach Fourier.
    /// </summary>
    public interface IFourierKoeffizienten
    {
        /// <summary>
        /// A0 Koeffizient.
        /// </summary>
        Nullable<double> A0 { get; set; }

        /// <summary>
        /// A1 Koeffizient.
        /// </summary>
        Nullable<double> A1 { get; set; }

        /// <summary>
        /// A2 Koeffizient.
        /// </summary>
        Nullable<double> A2 { get; set; }

        /// <summary>
        /// B1 Koeffizient.
        /// </summary>
        Nullable<double> B1 { get; set; }

        /// <summary>
        /// B2 Koeffizient.
        /// </summary>
        Nullable<double> B2 { get; set; }
    }
}
