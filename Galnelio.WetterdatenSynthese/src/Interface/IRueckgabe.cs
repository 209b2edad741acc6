namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Die Rückgabe der temperaturspezifische Parameter.
    /// </summary>
    public interface IRueckgabe
    {
        /// <summary>
        /// Die Temperaturwerte.
        /// </summary>
        double[] Temperatur { get; set; }
    }
}
