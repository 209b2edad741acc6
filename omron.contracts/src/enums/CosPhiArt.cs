namespace omron.contracts.enums
{
    /// <summary>
    /// Kind of reactive power used with CosPhi.
    /// </summary>
    public enum CosPhiArt
    {
        Induktiv,
        Kapazitiv,
        // Further names of the same two kinds, as the generator page calls them.
        INDUKTIV = Induktiv,
        Ind = Induktiv,
        KAPAZITIV = Kapazitiv
    }
}
