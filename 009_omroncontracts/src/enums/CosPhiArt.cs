namespace omron.contracts.enums
{
    /// <summary>
    /// Kind of reactive power used with CosPhi.
    /// </summary>
    public enum CosPhiArt
    {
        Induktiv,
        Kapazitiv
    }
}
