namespace Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten
{
    /// <summary>
    /// Rueckgabe der Haeufigkeits-Daten.
    /// </summary>
    public interface IHaeufigkeitenRueckgabe : IRueckgabe
    {
        /// <summary>
        /// Die Einstrahlungshaeufigkeit.
        /// </summary>
        int[] Einstrahlungshaeufigkeit { get; set; }
    }
}
