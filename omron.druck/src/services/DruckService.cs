/*
 * Prints project pages and loads a location together with its raw data. Drucken publishes a save
 * event, then resolves a print engine and a main print range from the container, copies the four
 * section flags from the configuration onto the range and starts printing. GetStandort looks up
 * the location, then its raw data by the id the location holds, and wraps both in a successful
 * answer. Any exception on the way, including those raised for unsuccessful lookups, becomes a
 * warning answer instead of propagating.
 */
using System;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.common;
using omron.contracts.druck;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.antwort;

namespace omron.druck.services
{
    /// <summary>
    /// handles printing of projekt pages
    /// </summary>
    public class DruckService : IDruckService
    {
        private const int c_AnzahlTeilgeneratoren = 3;
        private readonly IUnityContainer m_UnityContainer;
        private readonly IAntwortHelperService m_AntwortHelperService;
        private readonly IStandortService m_StandortService;
        private readonly IEventAggregator m_EventAggregator;

        public DruckService(IUnityContainer p_UnityContainer, IAntwortHelperService p_AntwortHelperService, IStandortService p_StandortService, IEventAggregator p_EventAggregator)
        {
            m_UnityContainer = p_UnityContainer;
            m_AntwortHelperService = p_AntwortHelperService;
            m_StandortService = p_StandortService;
            m_EventAggregator = p_EventAggregator;
        }

        /// <summary>
        /// triggers print
        /// </summary>
        public void Drucken(IDruckKonfiguration p_Konfiguration)
        {
            // The wait cursor covers both saving and printing, and the using block disposes it
            // even if one of them throws.
            using (CustomCursor.DoWaitCursor)
            {
                // zunächst speichern
                m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Publish(null);

                // Engine and range come from the container on each call, so the range gets its
                // flags before it is handed to the engine.
                IPrintEngine t_PrintEngine = m_UnityContainer.Resolve<IPrintEngine>();

                IPrintRangeMain t_PrintRangeMain = m_UnityContainer.Resolve<IPrintRangeMain>();
                t_PrintRangeMain.PrintProjektdatenVorgabe = p_Konfiguration.Projektdaten;
                t_PrintRangeMain.PrintGeneratordatenVorgabe = p_Konfiguration.Generator;
                t_PrintRangeMain.PrintAuslegungVorgabe = p_Konfiguration.Auslegung;
                t_PrintRangeMain.PrintErtragVorgabe = p_Konfiguration.Ertrag;
                t_PrintEngine.addPrintRange(t_PrintRangeMain);
                // The configuration's Preview flag is passed straight through to the engine.
                t_PrintEngine.startPrinting(p_Konfiguration.Preview);
            }
        }

        public IAntwortObjekt<Tuple<IStandortM, IRohdatenM>> GetStandort(string p_StandortId)
        {
            IAntwortObjekt<Tuple<IStandortM, IRohdatenM>> t_Antwort = null;
            try
            {
                IAntwortObjekt<IStandortM> t_StandortAntwort = m_StandortService.GetStandortById(p_StandortId);
                // An unsuccessful answer is turned into an exception so that the catch below
                // builds the warning answer, and Daten of a failed answer is never read.
                if (!t_StandortAntwort.Erfolgreich)
                {
                    throw new ArgumentException("StandortId");
                }
                // The raw data id comes from the location found above, so this lookup depends on
                // that one succeeding first.
                IAntwortObjekt<IRohdatenM> t_RohdatenAntwort = m_StandortService.GetRohdaten(t_StandortAntwort.Daten.RohdatenId);
                if (!t_RohdatenAntwort.Erfolgreich)
                {
                    throw new ArgumentException("RohdatenId");
                }
                t_Antwort = m_AntwortHelperService.GetAntwortObjekt(true, new Tuple<IStandortM, IRohdatenM>(t_StandortAntwort.Daten, t_RohdatenAntwort.Daten));
            }
            catch(Exception t_Ex)
            {
                // Both branches assign t_Antwort, so the method never returns its initial null.
                t_Antwort = m_AntwortHelperService.GetAntwortObjekt<Tuple<IStandortM, IRohdatenM>>(t_Ex, Category.Warn);
            }
            return t_Antwort;
        }
    }
}
