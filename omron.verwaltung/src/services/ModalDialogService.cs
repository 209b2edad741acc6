/*
 * Shows a user control as the content of a new modal window, sized from the given minimum, maximum
 * and start sizes and titled through a TLoc object built from the title key. Each open window is
 * stored under its view model, so CloseDialog can close it given only the view model. The Closed
 * handler removes that entry, then calls the optional close callback. The region manager is
 * attached to every window so regions inside the view can be found.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.localization;
using omron.contracts.services;
using omron.contracts.viewmodels;

namespace omron.verwaltung.services
{
    /// <summary>
    /// Zeigt eine View in einem eigenen modalen Fenster über dem Hauptfenster. Der Titel kommt
    /// übersetzt aus TLoc; das Fenster bekommt den RegionManager, damit Regionen in der View arbeiten.
    /// </summary>
    public class ModalDialogService : IModalDialogService
    {
        private readonly IUnityContainer m_UnityContainer;
        // Werte sind die Fenster (object, damit der Dienst ohne WPF geladen werden kann)
        private readonly Dictionary<object, object> m_Fenster = new Dictionary<object, object>();

        public ModalDialogService(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
        }

        public void ShowDialog<TVm, TLoc>(UserControl p_View, TVm p_ViewModel, string p_TitleKey, ImageSource p_Icon,
                                          Size p_MinViewSize, Size p_MaxViewSize, Size p_StartViewSize)
            where TVm : IDialogViewModel where TLoc : ITranslationData, new()
        {
            // Same as the overload below, without a close callback.
            ShowDialog<TVm, TLoc>(p_View, p_ViewModel, p_TitleKey, p_Icon, p_MinViewSize, p_MaxViewSize, p_StartViewSize, null);
        }

        public void ShowDialog<TVm, TLoc>(UserControl p_View, TVm p_ViewModel, string p_TitleKey, ImageSource p_Icon,
                                          Size p_MinViewSize, Size p_MaxViewSize, Size p_StartViewSize,
                                          Action<TVm, Window> p_OnDialogClose)
            where TVm : IDialogViewModel where TLoc : ITranslationData, new()
        {
            TLoc titel = new TLoc { Key = p_TitleKey };
            p_View.DataContext = p_ViewModel;
            // Manual sizing makes the start Width and Height apply instead of sizing the window to
            // the view's content.
            Window fenster = new Window
            {
                Content = p_View,
                Title = Convert.ToString(titel.Value),
                SizeToContent = SizeToContent.Manual,
                ResizeMode = ResizeMode.CanResize,
                ShowInTaskbar = false,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                MinWidth = p_MinViewSize.Width,
                MinHeight = p_MinViewSize.Height,
                MaxWidth = p_MaxViewSize.Width,
                MaxHeight = p_MaxViewSize.Height,
                Width = p_StartViewSize.Width,
                Height = p_StartViewSize.Height
            };
            if (p_Icon != null)
            {
                fenster.Icon = p_Icon;
            }
            // Owner is set only once the main window is loaded, because WPF rejects as owner a
            // window that has not been shown. Otherwise the dialog has no owner.
            if (Application.Current != null && Application.Current.MainWindow != null && Application.Current.MainWindow.IsLoaded)
            {
                fenster.Owner = Application.Current.MainWindow;
            }
            RegionManager.SetRegionManager(fenster, m_UnityContainer.Resolve<IRegionManager>());
            RegionManager.UpdateRegions();

            // A view model shown again while its first window is still open replaces the entry, so
            // CloseDialog then reaches the newer window.
            m_Fenster[p_ViewModel] = fenster;
            fenster.Closed += (p_Sender, p_E) =>
            {
                m_Fenster.Remove(p_ViewModel);
                if (p_OnDialogClose != null)
                {
                    p_OnDialogClose(p_ViewModel, fenster);
                }
            };
            fenster.ShowDialog();
        }

        public void CloseDialog<TVm>(TVm p_ViewModel) where TVm : IDialogViewModel
        {
            object fenster;
            // A null, unknown or already closed view model is ignored.
            if (p_ViewModel != null && m_Fenster.TryGetValue(p_ViewModel, out fenster))
            {
                ((Window)fenster).Close();
            }
        }
    }
}
