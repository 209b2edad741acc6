namespace omron.contracts.models
{
    /// <summary>
    /// Model of the results page.
    /// </summary>
    public interface IErgebnisOberflaecheM
    {
    }
}
