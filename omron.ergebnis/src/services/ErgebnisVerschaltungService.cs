/*
 * Supplies the wiring result model and computes string voltages. GetModel hands out a
 * container-resolved model with an empty MPPT list. GetUoc and GetUmpp multiply the single-module
 * voltage, which the PV module reports for a given temperature, by the module count.
 */
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.models;
using omron.contracts.services;
using Galnelio.Interface.Elektrik;
using System.Collections.ObjectModel;

namespace omron.ergebnis.services
{
    /// <summary>
    /// Service zur Berechnung der Verschaltung
    /// </summary>
    internal class ErgebnisVerschaltungService : IErgebnisVerschaltungService
    {
        #region Felder
        private readonly IUnityContainer m_UnityContainer;
        #endregion


        #region Konstruktoren
        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="ErgebnisVerschaltungService"/> Klasse.
        /// </summary>
        /// <param name="p_UnityContainer">The p_ unity container.</param>
        public ErgebnisVerschaltungService(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
        }
        #endregion


        #region IErgebnisVerschaltungService Member

        /// <summary>
        /// Gets the model.
        /// </summary>
        /// <returns></returns>
        public IErgebnisVerschaltungM GetModel()
        {
            IErgebnisVerschaltungM model = m_UnityContainer.Resolve<IErgebnisVerschaltungM>();
            // Replaces whatever list the resolved model carries, so each call starts with no MPPT
            // entries.
            model.MpptListe = new ObservableCollection<IMpptM>();

            return model;
        }

        public double GetUoc(IPVModul p_PvModul, double p_Temperatur, int p_AnzahlModule)
        {
            // The temperature is cast to decimal for the module call, and a NaN or out-of-range
            // double throws OverflowException here. Example: 40.5 V per module times 20 modules
            // gives 810 V.
            decimal uoc = p_PvModul.getUoc_V((decimal)p_Temperatur, 1000, false);
            return (double)(uoc * p_AnzahlModule);
        }

        public double GetUmpp(IPVModul p_PvModul, double p_Temperatur, int p_AnzahlModule)
        {
            // Same scaling as GetUoc, applied to the module's MPP voltage.
            decimal umpp = p_PvModul.getUmpp_V((decimal)p_Temperatur, 1000, false);
            return (double)(umpp * p_AnzahlModule);
        }

        #endregion
    }
}
