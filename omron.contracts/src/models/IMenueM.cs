namespace omron.contracts.models
{
    /// <summary>
    /// Model of the main menu.
    /// </summary>
    public interface IMenueM
    {
    }
}
