/*
 * Keeps one list of the user's own PV modules, loaded on first request from the administration
 * service, and writes the whole list back after every change to it. The edited module and the edit
 * result are parked here so the editing view and the overview can pass them to each other. Only a
 * true result puts the module into the list. After each save, DatenbankNeugeladenEvent is
 * published with a null payload.
 */
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.verwaltung.services
{
    /// <summary>
    /// Dienst der Übersicht der eigenen PV-Module. Die Liste wird aus der Benutzerdatenbank geladen;
    /// jede Änderung der Liste (neu, bearbeitet, gelöscht) wird sofort gespeichert und gemeldet,
    /// damit die Modullisten der Dächer sie anbieten.
    /// </summary>
    public class PvModulUebersichtService : IPvModulUebersichtService
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IEventAggregator m_EventAggregator;
        private IPvModulUebersichtM m_Model;
        private IPvModulM m_BearbeitetesModel;
        private bool? m_Result;

        public PvModulUebersichtService(IUnityContainer p_UnityContainer, IVerwaltungsService p_VerwaltungsService, IEventAggregator p_EventAggregator)
        {
            m_UnityContainer = p_UnityContainer;
            m_VerwaltungsService = p_VerwaltungsService;
            m_EventAggregator = p_EventAggregator;
        }

        public IPvModulUebersichtM GetModel()
        {
            // The model is built once per service instance, and a failed or empty load gives an
            // empty list. The change handler is attached only here, so it runs once per change.
            if (m_Model == null)
            {
                m_Model = m_UnityContainer.Resolve<IPvModulUebersichtM>();
                IAntwortObjekt<System.Collections.Generic.List<IPvModulM>> antwort = m_VerwaltungsService.GetBenutzerPvModulDatenbank(true);
                m_Model.Module = new ObservableCollection<IPvModulM>(antwort.Erfolgreich && antwort.Daten != null ? antwort.Daten : new System.Collections.Generic.List<IPvModulM>());
                m_Model.Module.CollectionChanged += ModuleChanged;
            }
            return m_Model;
        }

        /// <summary>
        /// Nimmt das bearbeitete Modul entgegen. Mit p_Result true ersetzt es das Modul gleicher
        /// Artikelnummer in der Liste oder kommt neu hinzu.
        /// </summary>
        public void SetBearbeitetesModel(IPvModulM p_PvModul, bool? p_Result = null)
        {
            m_BearbeitetesModel = p_PvModul;
            // The result is stored whatever its value; false and null leave the list untouched.
            m_Result = p_Result;

            if (p_Result == true && p_PvModul != null)
            {
                ObservableCollection<IPvModulM> module = GetModel().Module;
                // Modules are matched by ArtNr. An edited copy of "8001" replaces the entry at
                // that index and raises a Replace change, while a new "8006" is appended and
                // raises an Add; both trigger saving.
                IPvModulM vorhanden = module.FirstOrDefault(p_M => p_M.ArtNr == p_PvModul.ArtNr);
                if (vorhanden != null)
                {
                    module[module.IndexOf(vorhanden)] = p_PvModul;
                }
                else
                {
                    module.Add(p_PvModul);
                }
            }
        }

        public IPvModulM GetBearbeitetesModel()
        {
            return m_BearbeitetesModel;
        }

        public bool? GetModulBearbeitenResult()
        {
            return m_Result;
        }

        /// <summary>
        /// Prüft ein eigenes Modul: Hersteller und Typ gesetzt, die Kennwerte größer 0 und der
        /// Temperaturkoeffizient der Leerlaufspannung nicht positiv.
        /// </summary>
        public bool UeberpruefeEigenesModul(IPvModulM p_Modul)
        {
            if (p_Modul == null)
            {
                return false;
            }
            if (string.IsNullOrEmpty(p_Modul.Hersteller) || string.IsNullOrEmpty(p_Modul.Name))
            {
                return false;
            }
            // For example, a coefficient of -120 or 0 passes and +5 fails. A zero or negative
            // value in any of these nine fields also fails.
            double[] positiv =
            {
                p_Modul.MppLeistungW, p_Modul.MppSpannungStcV, p_Modul.MppStromStcA, p_Modul.LeerlaufspannungStcV,
                p_Modul.KurzschlussstromStcA, p_Modul.Hoehe, p_Modul.Breite, p_Modul.Tiefe, p_Modul.MaxSystemspannungV
            };
            return positiv.All(p_Wert => p_Wert > 0) && p_Modul.TkLeerlaufspannungMvProK <= 0;
        }

        private void ModuleChanged(object p_Sender, NotifyCollectionChangedEventArgs p_E)
        {
            // Every single add, replace or remove saves the full list.
            m_VerwaltungsService.SpeichereBenutzerPvModulDatenbank(m_Model.Module.ToList());
            m_EventAggregator.GetEvent<DatenbankNeugeladenEvent>().Publish(null);
        }
    }
}
