/*
 * Picks the DataTemplate for an item in a message list. It tests the item against four message
 * view model interfaces and looks up the matching keyed resource, starting from the container
 * element.
 */
namespace omron.mitteilung.selector
{

    using System.Windows;
    using System.Windows.Controls;
    using contracts.viewmodels;

    public class NachrichtTemplateSelector : DataTemplateSelector
    {

        public override DataTemplate SelectTemplate(object item,
                                                    DependencyObject container)
        {
            var element = container as FrameworkElement;
            // A null item, or a container that is not a FrameworkElement, cannot look up
            // resources. Both fall through to null, leaving WPF to use its default presentation.
            if (element != null && item != null)
            {
                // The first matching interface wins, so an item that implements several of these
                // interfaces gets the earliest template. FindResource throws if the key is not in
                // scope.
                if (item is IHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Simple") as DataTemplate;
                }

                if (item is IExtendedHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Extended") as DataTemplate;
                }

                if (item is ISpacerHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Spacer") as DataTemplate;
                }

                if (item is IMultiHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Multi") as DataTemplate;
                }
            }

            return null;
        }

    }

}
