/*
 * Binds the inputs of one MPPT — module count, Modulfeld and Strang — to an IMpptEingabeM model
 * that the view model holds for its whole lifetime. The text setters parse integers and write only
 * changed values. Each real change calls the Nachverschalten callback so its owner can redo the
 * wiring. SetModel copies values into the held model and GetModel hands that same instance back
 * out. After AuslegungAbgeschlossenEvent, the Teilgeneratoren are reloaded and MpptNummerMax is
 * announced again.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using Galnelio.Auslegung.Kombination;

namespace omron.ergebnis.viewmodels
{
    public class MpptEingabeVm : NotificationObject, IMpptEingabeVm
    {

        private readonly IMpptEingabeM m_MpptEingabeM;
        private readonly IVerwaltungsService m_VerwaltungsService;
        /// <summary>
        /// Null until the first AuslegungAbgeschlossenEvent arrives.
        /// </summary>
        private Dictionary<int, ITeilgenerator> m_Teilgeneratoren;
        public MpptEingabeVm(IMpptEingabeM p_MpptEingabeM, IEventAggregator p_EventAggregator, IVerwaltungsService p_VerwaltungsService)
        {
            m_MpptEingabeM = p_MpptEingabeM;
            m_VerwaltungsService = p_VerwaltungsService;
            p_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Subscribe(OnAuslegungAbgeschlossen);
        }

        private void OnAuslegungAbgeschlossen(DataList p_DataList)
        {
            m_Teilgeneratoren = m_VerwaltungsService.GetTeilgeneratoren();
            // MpptNummerMax always returns 3. The notification only makes bindings read it again.
            RaisePropertyChanged(() => MpptNummerMax);
        }

        public int MpptNummerMax
        {
            get
            {
                return 3;
            }
        }

        private void VerschalteNach()
        {
            // With no callback assigned, edits still update the model but trigger no rewiring.
            if (Nachverschalten != null)
            {
                Nachverschalten();
            }
        }

        public void SetModel(IMpptEingabeM p_MpptEingabeM)
        {
            // Copies only three fields into the existing model and does not store the argument, so
            // MpptNummer is not taken over. The owner keeps its own instance.
            m_MpptEingabeM.ModuleAnzahl = p_MpptEingabeM.ModuleAnzahl;
            m_MpptEingabeM.Modulfeld = p_MpptEingabeM.Modulfeld;
            m_MpptEingabeM.Strang = p_MpptEingabeM.Strang;
            RaisePropertyChanged(string.Empty);
        }

        public IMpptEingabeM GetModel()
        {
            // Returns the same instance that the setters write to, so the caller sees later edits.
            return m_MpptEingabeM;
        }

        /// <summary>
        /// A plain property, so assigning a new delegate replaces any earlier one instead of adding
        /// to it.
        /// </summary>
        public NachverschaltenDelegate Nachverschalten
        {
            get;
            set;
        }

        public string ModuleAnzahl
        {
            get
            {
                return m_MpptEingabeM.ModuleAnzahl.ToString(CultureInfo.CurrentUICulture);
            }
            set
            {
                int moduleAnzahl;
                // Text that does not parse, such as "abc", leaves the model unchanged.
                // PropertyChanged is still raised so bindings can read the old number back.
                if (Int32.TryParse(value, out moduleAnzahl))
                {
                    // Entering the value already held, such as "5" when the count is 5, calls no
                    // callback.
                    if (m_MpptEingabeM.ModuleAnzahl != moduleAnzahl)
                    {
                        m_MpptEingabeM.ModuleAnzahl = moduleAnzahl;
                        VerschalteNach();
                    }

                }
                RaisePropertyChanged(() => ModuleAnzahl);
            }
        }

        public string Modulfeld
        {
            get
            {
                return m_MpptEingabeM.Modulfeld.ToString(CultureInfo.CurrentUICulture);
            }
            set
            {
                int modulfeld;
                if (Int32.TryParse(value, out modulfeld))
                {
                    if (m_MpptEingabeM.Modulfeld != modulfeld)
                    {
                        m_MpptEingabeM.Modulfeld = modulfeld;
                        VerschalteNach();
                    }
                }
                RaisePropertyChanged(() => Modulfeld);
            }
        }

        public int MpptNummer
        {
            get
            {
                return m_MpptEingabeM.MpptNummer;
            }
            set
            {
                // Unlike the text setters, this one has no change check and does not call
                // Nachverschalten.
                m_MpptEingabeM.MpptNummer = value;
                RaisePropertyChanged(() => MpptNummer);
            }
        }

        public string Strang
        {
            get
            {
                return m_MpptEingabeM.Strang.ToString(CultureInfo.CurrentUICulture);
            }
            set
            {
                int strang;
                if (Int32.TryParse(value, out strang))
                {
                    if (m_MpptEingabeM.Strang != strang)
                    {
                        m_MpptEingabeM.Strang = strang;
                        VerschalteNach();
                    }
                }
                RaisePropertyChanged(() => Strang);
            }
        }
    }
}
