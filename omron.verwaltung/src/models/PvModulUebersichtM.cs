using System.Collections.ObjectModel;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.models;

namespace omron.verwaltung.models
{
    /// <summary>
    /// Liste der eigenen PV-Module für die Übersicht.
    /// </summary>
    public class PvModulUebersichtM : NotificationObject, IPvModulUebersichtM
    {
        private ObservableCollection<IPvModulM> m_Module = new ObservableCollection<IPvModulM>();

        /// <summary>
        /// Die eigenen PV-Module.
        /// </summary>
        public ObservableCollection<IPvModulM> Module
        {
            get { return m_Module; }
            set
            {
                m_Module = value;
                RaisePropertyChanged(() => Module);
            }
        }
    }
}
