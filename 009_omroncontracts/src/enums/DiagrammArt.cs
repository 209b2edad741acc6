namespace omron.contracts.enums
{
    /// <summary>
    /// Diagram type: power curve or U-I curve.
    /// </summary>
    public enum DiagrammArt
    {
        PKennlinie,
        UiKennlinie
    }
}
