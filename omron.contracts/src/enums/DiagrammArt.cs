namespace omron.contracts.enums
{
    /// <summary>
    /// Diagram type: power curve or U-I curve.
    /// </summary>
    public enum DiagrammArt
    {
        PKennlinie,
        UiKennlinie,
        // Further names of the same two diagrams, as the results page and the print call them.
        Leistung = PKennlinie,
        P_U = PKennlinie,
        Udc = PKennlinie,
        Strom = UiKennlinie,
        U_I = UiKennlinie,
        Iarray = UiKennlinie
    }
}
