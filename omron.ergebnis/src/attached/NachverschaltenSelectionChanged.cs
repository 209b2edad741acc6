/*
 * Setting the attached IsEnabled to true on a Selector subscribes a static handler to its
 * SelectionChanged, and setting it to false unsubscribes; the handler publishes through the static
 * EventAggregator.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using Microsoft.Practices.Prism.Events;
using omron.contracts.events;

namespace omron.ergebnis.attached
{
    /// <summary>
    /// Angehängtes Verhalten für die Liste der MPP-Tracker einer Verschaltung: wählt der Anwender eine
    /// Zeile aus, wird ihr Index (ab 0) als MpptGotFocusEvent gemeldet, damit die Diagramme diesen
    /// Tracker zeigen. Den EventAggregator setzt der AuslegungsService.
    /// </summary>
    public static class NachverschaltenSelectionChanged
    {
        /// <summary>
        /// Shared by all selectors; while it is null, selection changes are dropped.
        /// </summary>
        public static IEventAggregator EventAggregator { get; set; }

        public static readonly DependencyProperty IsEnabledProperty =
            DependencyProperty.RegisterAttached("IsEnabled", typeof(bool), typeof(NachverschaltenSelectionChanged),
                                                new PropertyMetadata(false, OnIsEnabledChanged));

        public static bool GetIsEnabled(DependencyObject p_Objekt)
        {
            return (bool)p_Objekt.GetValue(IsEnabledProperty);
        }

        public static void SetIsEnabled(DependencyObject p_Objekt, bool p_Wert)
        {
            p_Objekt.SetValue(IsEnabledProperty, p_Wert);
        }

        private static void OnIsEnabledChanged(DependencyObject p_Objekt, DependencyPropertyChangedEventArgs p_E)
        {
            var l_Selector = p_Objekt as Selector;
            if (l_Selector == null)
            {
                return;
            }
            // Removing first means the handler is never attached twice, and removing a handler
            // that is not attached does nothing.
            l_Selector.SelectionChanged -= SelectionChanged;
            if ((bool)p_E.NewValue)
            {
                l_Selector.SelectionChanged += SelectionChanged;
            }
        }

        private static void SelectionChanged(object p_Sender, System.Windows.Controls.SelectionChangedEventArgs p_E)
        {
            var l_Selector = (Selector)p_Sender;
            // A cleared selection gives -1 and is not published; choosing the third row publishes
            // 2.
            if (EventAggregator != null && l_Selector.SelectedIndex >= 0)
            {
                EventAggregator.GetEvent<MpptGotFocusEvent>().Publish(l_Selector.SelectedIndex);
            }
        }
    }
}
