namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Rohdaten Schnittstelle.
    /// </summary>
    public interface IUebergabe
    {
        /// <summary>
        /// Die Rohdaten.
        /// </summary>
        IRohdaten Rohdaten { get; set; }
    }
}
