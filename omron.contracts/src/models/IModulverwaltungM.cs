namespace omron.contracts.models
{
    /// <summary>
    /// Model of the PV module manager.
    /// </summary>
    public interface IModulverwaltungM
    {
    }
}
