/*
 * Declares how a UserControl and its view model are shown in a dialog Window and closed again. TVm
 * must be an IDialogViewModel. TLoc must implement ITranslationData and have a parameterless
 * constructor, so the implementation can create it itself. The title is passed as a key, not as
 * text.
 */
using System.Windows;
using Microsoft.Practices.Prism.Regions;
using System.Windows.Controls;
using System.Windows.Media;
using omron.contracts.localization;
using omron.contracts.viewmodels;

namespace omron.contracts.services
{
  public interface IModalDialogService
  {
    /// <summary>
    /// Takes a minimum, maximum and start size for the view. The callback receives the view model
    /// together with the Window it was shown in.
    /// </summary>
    void ShowDialog<TVm, TLoc>(UserControl p_View, TVm p_ViewModel, string p_TitleKey,
                               ImageSource p_Icon, Size p_MinViewSize, Size p_MaxViewSize,
                               Size p_StartViewSize, System.Action<TVm, Window> p_OnDialogClose) where TVm : IDialogViewModel where TLoc : ITranslationData, new();

    void ShowDialog<TVm, TLoc>(UserControl p_View, TVm p_ViewModel, string p_TitleKey,
                               ImageSource p_Icon, Size p_MinViewSize, Size p_MaxViewSize,
                               Size p_StartViewSize) where TVm : IDialogViewModel where TLoc : ITranslationData, new();

    /// <summary>
    /// Takes only the view model: there is no window or view argument.
    /// </summary>
    void CloseDialog<TVm>(TVm p_ViewModel) where TVm : IDialogViewModel;
  }
}
