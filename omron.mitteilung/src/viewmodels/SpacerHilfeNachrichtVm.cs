/*
 * Stands for an empty gap between help lines, and its only setting is a font size that fixes the
 * height of the gap.
 */
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.viewmodels;

namespace omron.mitteilung.viewmodels
{
    public class SpacerHilfeNachrichtVm : NotificationObject, ISpacerHilfeNachrichtVm
    {
        #region Backingfields

        /// <summary>
        /// 12 matches the default size of a text help line.
        /// </summary>
        private double m_FontSize = 12;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// FontSize
        /// </summary>
        public double FontSize
        {
            get
            {
                return m_FontSize;
            }
            set
            {
                m_FontSize = value;
                RaisePropertyChanged(() => this.FontSize);
            }
        }
        #endregion Properties
    }
}
