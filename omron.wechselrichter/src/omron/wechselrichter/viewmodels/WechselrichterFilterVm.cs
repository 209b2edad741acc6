/*
 * A filter entry for inverter lists, holding an Id, a name produced by a delegate and a predicate
 * over list items. Name has no storage of its own and calls the delegate each time it is read.
 * Because of that, setting NameFunction also announces Name. A language change received through
 * the event aggregator re-announces Name as well, so bound views read it again, presumably in the
 * new language.
 */
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.viewmodels;
using System;
using System.Globalization;

namespace omron.wechselrichter.viewmodels
{
    public class WechselrichterFilterVm : NotificationObject, IWechselrichterFilterVm
    {
        #region Felder

        private int m_Id;
        private Func<string> m_NameFunction;
        private Predicate<object> m_Filter;

        #endregion

        #region IWechselrichterFilterVm

        public int Id
        {
            get => m_Id;
            set
            {
                m_Id = value;
                RaisePropertyChanged(() => Id);
            }
        }

        public Func<string> NameFunction
        {
            get => m_NameFunction;
            set
            {
                m_NameFunction = value;
                RaisePropertyChanged(() => NameFunction);
                RaisePropertyChanged(() => Name);
            }
        }

        /// <summary>
        /// Empty when no delegate has been set; otherwise the delegate's current result.
        /// </summary>
        public string Name
        {
            get
            {
                if (m_NameFunction != null)
                {
                    return m_NameFunction();
                }
                return string.Empty;
            }
        }

        public Predicate<object> Filter
        {
            get => m_Filter;
            set
            {
                m_Filter = value;
                RaisePropertyChanged(() => Filter);
            }
        }

        #endregion

        #region Konstruktor

        /// <summary>
        /// The subscription is made on construction, so every instance reacts to language changes
        /// from the moment it exists.
        /// </summary>
        public WechselrichterFilterVm(IEventAggregator p_EventAggregator)
        {
            //Sprache ändern
            p_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        #endregion

        #region private Methoden

        /// <summary>
        /// The culture argument is not used; re-announcing Name is enough for views to call the
        /// delegate again.
        /// </summary>
        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            RaisePropertyChanged(() => Name);
        }

        #endregion
    }
}
