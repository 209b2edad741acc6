namespace Galnelio.WetterdatenSynthese.Interface.Zeitschritte
{
    /// <summary>
    /// Die Parameter für das Zeitschrittverfahren.
    /// </summary>
    public interface IZeitschritteParameter : IParameter
    {
    }
}
