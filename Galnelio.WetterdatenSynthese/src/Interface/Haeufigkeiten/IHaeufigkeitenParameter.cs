namespace Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten
{
    /// <summary>
    /// Die Parameter für das Haeutigkeitsverfahren.
    /// </summary>
    public interface IHaeufigkeitenParameter : IParameter
    {
        /// <summary>
        /// Maximale Einstrahlung.
        /// </summary>
        int MaximaleEinstrahlung { get; set; }
    }
}
