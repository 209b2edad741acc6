/*
 * Does the same lookup as NachrichtTemplateSelector for nested messages. It uses the Sub keys for
 * simple and extended items and shares the Nachricht_Spacer key.
 */
namespace omron.mitteilung.selector
{

    using System.Windows;
    using System.Windows.Controls;
    using contracts.viewmodels;

    public class SubNachrichtTemplateSelector : DataTemplateSelector
    {

        public override DataTemplate SelectTemplate(object item,
                                                    DependencyObject container)
        {
            var element = container as FrameworkElement;
            if (element != null && item != null)
            {
                // As in the top-level selector, the first matching interface decides the template.
                if (item is IHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Sub_Simple") as DataTemplate;
                }

                if (item is IExtendedHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Sub_Extended") as DataTemplate;
                }

                if (item is ISpacerHilfeNachrichtVm)
                {
                    return element.FindResource("Nachricht_Spacer") as DataTemplate;
                }
            }

            // There is no multi-message case here, so an IMultiHilfeNachrichtVm item matches
            // nothing and also ends up with null.
            return null;
        }

    }

}
