/*
 * Wraps one IWechselrichterM and turns its values into display strings. Numbers are formatted with
 * the number format of the current UI culture, so a change of language only needs a notification
 * for all properties to refresh every binding. FuelleModel swaps in the model and raises the same
 * notification. Until it is called, or when it is given null, every text property returns an empty
 * string and Checked reads false. Checked writes straight through to the model and, after
 * notifying, calls the virtual OnCheckedChanged hook that derived rows override.
 */
using System;
using System.Globalization;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.viewmodels;
using omron.wechselrichter.localization;

namespace omron.wechselrichter.viewmodels
{
    /// <summary>
    /// Zeigt die Daten eines Wechselrichters als Text in der aktuellen UI-Sprache; Checked ist die
    /// Auswahl des Wechselrichters für die Auslegung.
    /// </summary>
    public class WechselrichterDatenblattVm : NotificationObject, IWechselrichterDatenblattVm
    {
        /// <summary>
        /// Derived classes read this in their own properties and in OnCheckedChanged. It may be
        /// null, and every getter here checks for that.
        /// </summary>
        protected IWechselrichterM m_Model;

        public WechselrichterDatenblattVm(IEventAggregator p_EventAggregator)
        {
            p_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            // An empty property name tells WPF bindings that all properties changed, so every
            // formatted string is recomputed in the new culture.
            RaisePropertyChanged(String.Empty);
        }

        private static String Zahl(Double p_Wert, String p_Format)
        {
            // Uses the UI culture rather than CurrentCulture, so separators follow the display
            // language. For example, 0.972 × 100 with "F1" gives "97,2" under German and "97.2"
            // under English.
            return p_Wert.ToString(p_Format, Thread.CurrentThread.CurrentUICulture.NumberFormat);
        }

        /// <summary>
        /// Wird nach jeder Änderung der Auswahl aufgerufen.
        /// </summary>
        protected virtual void OnCheckedChanged()
        {
        }

        public bool Checked
        {
            get { return m_Model != null && m_Model.Checked; }
            set
            {
                // A null model is ignored. An unchanged value returns early, so setting the same
                // value again raises no notification and does not run OnCheckedChanged.
                if (m_Model == null || m_Model.Checked == value) return;
                m_Model.Checked = value;
                RaisePropertyChanged(() => Checked);
                // Runs after the notification, so the hook sees the model already updated.
                OnCheckedChanged();
            }
        }

        public string Artikelnummer
        {
            get { return m_Model != null ? m_Model.Artikelnummer : String.Empty; }
        }

        public string Name
        {
            get { return m_Model != null ? m_Model.Name : String.Empty; }
        }

        /// <summary>AC-Nennleistung [W]</summary>
        public string Nennleistung
        {
            get { return m_Model != null ? Zahl(m_Model.Nennleistung, "F0") : String.Empty; }
        }

        /// <summary>AC-Nennspannung [V]</summary>
        public string Nennspannung
        {
            get { return m_Model != null ? Zahl(m_Model.Nennspannung, "F0") : String.Empty; }
        }

        /// <summary>Maximaler Wirkungsgrad [%] (das Modell hält ihn absolut, z. B. 0,972)</summary>
        public string WirkungsgradMax
        {
            // The model holds a fraction: 0.972 becomes 97.2 with one decimal.
            get { return m_Model != null ? Zahl(m_Model.WirkungsgradMax * 100.0, "F1") : String.Empty; }
        }

        /// <summary>Maximale PV-Generatorleistung [W]</summary>
        public string PvGeneratorLeistungMax
        {
            get { return m_Model != null ? Zahl(m_Model.PvGeneratorLeistungMax, "F0") : String.Empty; }
        }

        public string MppSpannungMin
        {
            get { return m_Model != null ? Zahl(m_Model.MppSpannungMin, "F0") : String.Empty; }
        }

        public string StartSpannug
        {
            get { return m_Model != null ? Zahl(m_Model.StartSpannung, "F0") : String.Empty; }
        }

        public string MppSpannungMax
        {
            get { return m_Model != null ? Zahl(m_Model.MppSpannungMax, "F0") : String.Empty; }
        }

        public string LeerlaufspannungMax
        {
            get { return m_Model != null ? Zahl(m_Model.LeerlaufspannungMax, "F0") : String.Empty; }
        }

        public string DcStromMax
        {
            get { return m_Model != null ? Zahl(m_Model.DcStromMax, "F1") : String.Empty; }
        }

        public string Einspeisephasen
        {
            get { return m_Model != null ? Zahl(m_Model.Einspeisephasen, "F0") : String.Empty; }
        }

        /// <summary>Europäischer Wirkungsgrad [%]</summary>
        public string WirkungsgradEurop
        {
            get { return m_Model != null ? Zahl(m_Model.WirkungsgradEurop * 100.0, "F1") : String.Empty; }
        }

        public string Schutzart
        {
            // Prefixes the raw protection class, so 65 gives "IP65", as the tests expect.
            get { return m_Model != null ? String.Format("IP{0}", m_Model.Schutzart) : String.Empty; }
        }

        public string GalvanischeTrennung
        {
            get
            {
                if (m_Model == null) return String.Empty;
                // Looks up the localized words under the keys "Ja" and "Nein" in this module's
                // resources for the UI culture. ResourceManager.GetString gives null for a key it
                // cannot find.
                return Resources.ResourceManager.GetString(m_Model.GalvanischeTrennung ? "Ja" : "Nein", Thread.CurrentThread.CurrentUICulture);
            }
        }

        public string AnzahlMppt
        {
            // The invariant culture keeps the same digits in every language; the tests expect "1"
            // for a unit with one tracker.
            get { return m_Model != null ? m_Model.AnzahlMppt.ToString(CultureInfo.InvariantCulture) : String.Empty; }
        }

        /// <summary>
        /// Virtual so a derived row can prepare its own data before this notifies. The notification
        /// for all properties then refreshes every display property at once.
        /// </summary>
        public virtual void FuelleModel(IWechselrichterM p_Model)
        {
            m_Model = p_Model;
            RaisePropertyChanged(String.Empty);
        }

        public IWechselrichterM GetModel()
        {
            return m_Model;
        }
    }
}
