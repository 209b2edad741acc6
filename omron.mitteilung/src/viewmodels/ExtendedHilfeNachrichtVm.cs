/*
 * Groups an optional icon string with two help message view models, one for a header and one for
 * the content, so a view can bind them as a single unit. Each setter stores the value and notifies
 * bindings, and the class holds no logic beyond that.
 */
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.viewmodels;

namespace omron.mitteilung.viewmodels
{
    public class ExtendedHilfeNachrichtVm : NotificationObject, IExtendedHilfeNachrichtVm
    {
        #region Backingfields

        private string m_Icon = null;

        private IHilfeNachrichtVm m_Header = null;

        private IHilfeNachrichtVm m_Content = null;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// Header
        /// </summary>
        public IHilfeNachrichtVm Header
        {
            get
            {
                return m_Header;
            }
            set
            {
                m_Header = value;
                // The notification is raised on every assignment, even when the same instance is
                // set again, so bound views always refresh.
                RaisePropertyChanged(() => this.Header);
            }
        }

        /// <summary>
        /// Content
        /// </summary>
        public IHilfeNachrichtVm Content
        {
            get
            {
                return m_Content;
            }
            set
            {
                m_Content = value;
                RaisePropertyChanged(() => this.Content);
            }
        }

        /// <summary>
        /// Icon
        /// </summary>
        public string Icon
        {
            get
            {
                return m_Icon;
            }
            set
            {
                m_Icon = value;
                RaisePropertyChanged(() => this.Icon);
            }
        }

        #endregion Properties
    }
}
