namespace omron.contracts.viewmodels
{
    /// <summary>
    /// View model of a view that IModalDialogService shows as a modal dialog.
    /// </summary>
    public interface IDialogViewModel
    {
    }
}
