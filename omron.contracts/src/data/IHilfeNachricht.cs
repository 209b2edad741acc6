namespace omron.contracts.data
{
    /// <summary>
    /// One entry of the help window (a message, a spacer or a group of messages).
    /// </summary>
    public interface IHilfeNachricht
    {
    }
}
