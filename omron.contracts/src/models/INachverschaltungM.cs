namespace omron.contracts.models
{
    /// <summary>
    /// Model of the manual rewiring.
    /// </summary>
    public interface INachverschaltungM
    {
    }
}
