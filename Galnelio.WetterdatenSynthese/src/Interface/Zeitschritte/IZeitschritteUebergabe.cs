namespace Galnelio.WetterdatenSynthese.Interface.Zeitschritte
{
    /// <summary>
    /// Die Übergabe auf Zeitschrittebene.
    /// </summary>
    public interface IZeitschritteUebergabe : IUebergabe
    {
        /// <summary>
        /// Parameters for the time-step method; it parallels HaeufigkeitenParameter on the
        /// frequency transfer.
        /// </summary>
        IZeitschritteParameter ZeitschritteParameter { get; set; }
    }
}
