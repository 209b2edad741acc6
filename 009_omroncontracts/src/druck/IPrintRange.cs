namespace omron.contracts.druck
{
    /// <summary>
    /// A range of content that the print engine prints.
    /// </summary>
    public interface IPrintRange
    {
    }
}
