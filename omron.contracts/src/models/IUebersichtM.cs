namespace omron.contracts.models
{
    /// <summary>
    /// Model of the overview panel.
    /// </summary>
    public interface IUebersichtM
    {
    }
}
