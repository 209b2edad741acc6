/*
 * Holds a group of help messages in one observable list so a view can show several entries as a
 * block. The list is created in the constructor and can be replaced as a whole through the public
 * setter, which notifies bindings.
 */
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.data;
using omron.contracts.viewmodels;
using System.Collections.ObjectModel;

namespace omron.mitteilung.viewmodels
{
    public class MultiHilfeNachrichtVm : NotificationObject, IMultiHilfeNachrichtVm
    {
        #region Backingfields

        private ObservableCollection<IHilfeNachricht> m_Nachrichten = null;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// Nachrichten
        /// </summary>
        public ObservableCollection<IHilfeNachricht> Nachrichten
        {
            get
            {
                return m_Nachrichten;
            }
            set
            {
                m_Nachrichten = value;
                RaisePropertyChanged(() => this.Nachrichten);
            }
        }

        #endregion Properties

        #region Constructor

        public MultiHilfeNachrichtVm()
        {
            // The property setter is used here so the list exists from the start, and bindings see
            // a non-null collection right after construction.
            Nachrichten = new ObservableCollection<IHilfeNachricht>();
        }

        #endregion Constructor
    }
}
