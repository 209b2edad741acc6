namespace omron.contracts.models
{
    /// <summary>
    /// Model of the help panel.
    /// </summary>
    public interface IHilfeM
    {
    }
}
