namespace Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten
{
    /// <summary>
    /// Übergabe der Daten nach Häufigkeitsverfahren.
    /// </summary>
    public interface IHaeufigkeitenUebergabe : IUebergabe
    {
        /// <summary>
        /// Die Haeufigkeits-Parameter.
        /// </summary>
        IHaeufigkeitenParameter HaeufigkeitenParameter { get; set; }
    }
}
