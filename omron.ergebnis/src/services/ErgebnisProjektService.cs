/*
 * Builds the per-sub-generator input for a yield calculation, then returns a yield model wrapped
 * in an answer object. CalculateErtrag passes a fresh dictionary to FillUebergabe. FillUebergabe
 * reads the sub-generators and the stored location id from the administration service, then looks
 * up the location and its raw weather data through the location service. It fills one transfer
 * object per sub-generator with that data plus the generator's orientation and tilt. Models and
 * transfer objects come from the Unity container. A failed lookup ends filling with false, and an
 * exception becomes a warning-category answer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.models;
using omron.contracts.services;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;

namespace omron.ergebnis.services
{
    internal class ErgebnisProjektService : IErgebnisProjektService
    {
        #region Felder
        /// <summary>
        /// Used as a factory for models and transfer objects as well as holding dependencies.
        /// </summary>
        private readonly IUnityContainer m_UnityContainer;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IStandortService m_StandortService;
        private readonly IAntwortHelperService m_AntwortHelperService;
        #endregion


        #region Konstruktoren
        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="ErgebnisProjektService"/> Klasse.
        /// </summary>
        /// <param name="p_UnityContainer">The p_ unity container.</param>
        /// <param name="p_VerwaltungsService">The p_ verwaltungs service.</param>
        /// <param name="p_StandortService">The p_ standort service.</param>
        /// <param name="p_AntwortHelperService">The p_ antwort helper service.</param>
        public ErgebnisProjektService(IUnityContainer p_UnityContainer, IVerwaltungsService p_VerwaltungsService, IStandortService p_StandortService, IAntwortHelperService p_AntwortHelperService)
        {
            m_UnityContainer = p_UnityContainer;
            m_VerwaltungsService = p_VerwaltungsService;
            m_StandortService = p_StandortService;
            m_AntwortHelperService = p_AntwortHelperService;
        }
        #endregion


        #region Interfacemethoden

        /// <summary>
        /// Gets the model.
        /// </summary>
        /// <returns></returns>
        public IErgebnisProjektM GetModel()
        {
            return m_UnityContainer.Resolve<IErgebnisProjektM>();
        }

        /// <summary>
        /// Gets the erzeugung.
        /// </summary>
        /// <returns></returns>
        public IAntwortObjekt<IErtragM> CalculateErtrag()
        {
            IAntwortObjekt<IErtragM> antwortObjekt = null;

            try
            {
                var uebergabeParams = new Dictionary<int, IHaeufigkeitenUebergabe>();

                // The dictionary is local and starts empty, so filling adds one entry per
                // sub-generator key and overwrites nothing.
                FillUebergabe(ref uebergabeParams);

                IErtragM model = m_UnityContainer.Resolve<IErtragM>();


                antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, model);
            }
            catch (Exception excp)
            {
                // Any exception from filling or resolving is turned into an answer object tagged
                // with the Warn category instead of propagating to the caller.
                antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IErtragM>(excp, Category.Warn);
            }

            return antwortObjekt;
        }

        private bool FillUebergabe(ref Dictionary<int, IHaeufigkeitenUebergabe> p_UebergabeParams)
        {
            Dictionary<int, ITeilgenerator> teilgeneratoren = m_VerwaltungsService.GetTeilgeneratoren();

            // Checks run in this order, and each failure returns false before the dictionary is
            // touched: no sub-generators, no stored location id, failed location lookup, failed
            // raw-data lookup.
            if (teilgeneratoren == null || teilgeneratoren.Count == 0)
            {
                return false;
            }

            string standortId = m_VerwaltungsService.LadeStandort();

            if (string.IsNullOrEmpty(standortId))
            {
                return false;
            }

            IAntwortObjekt<IStandortM> standort = m_StandortService.GetStandortById(standortId);

            if (!standort.Erfolgreich)
            {
                return false;
            }

            // Uses the raw-data id stored on the location, so the location lookup must succeed
            // first.
            IAntwortObjekt<IRohdatenM> antwortRohdaten = m_StandortService.GetRohdaten(standort.Daten.RohdatenId);

            if (!antwortRohdaten.Erfolgreich)
            {
                return false;
            }

            // Übergabeparameter füllen
            foreach (KeyValuePair<int, ITeilgenerator> parameter in teilgeneratoren)
            {
                // The key is reserved with null and replaced by the filled object at the end of
                // this iteration; an exception while filling leaves that null entry behind.
                if (!p_UebergabeParams.ContainsKey(parameter.Key))
                {
                    p_UebergabeParams.Add(parameter.Key, null);
                }

                // A new transfer object for each sub-generator: the location data is copied into
                // every one, and only orientation and tilt differ between entries.
                var uebergabe = m_UnityContainer.Resolve<IHaeufigkeitenUebergabe>();
                uebergabe.Rohdaten.Breitengrad = antwortRohdaten.Daten.Breitengrad;
                uebergabe.Rohdaten.Laengengrad = antwortRohdaten.Daten.Laengengrad;
                // ToArray copies the values, so later changes to the raw-data collections do not
                // reach the transfer object.
                uebergabe.Rohdaten.Einstrahlungsdaten = antwortRohdaten.Daten.Einstrahlungen.Select(p_E => p_E.Value).ToArray();
                uebergabe.Rohdaten.Temperaturwerte = antwortRohdaten.Daten.Temperaturen.Select(p_T => p_T.Value).ToArray();
                uebergabe.HaeufigkeitenParameter.Ausrichtung = parameter.Value.Ausrichtung;
                uebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull = antwortRohdaten.Daten.HNN;
                // The int cast drops the fraction: a peak radiation of 1023.7 is passed as 1023.
                uebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung = (int)antwortRohdaten.Daten.Einstrahlungen.Max(p_E => p_E.Value);
                uebergabe.HaeufigkeitenParameter.Neigung = parameter.Value.Neigung;

                int zone;
                // Zones are held as strings; one that does not parse leaves the parameter as the
                // resolved object had it. The same zone variable is reused for the second zone.
                if (int.TryParse(antwortRohdaten.Daten.Temperaturzone, out zone))
                {
                    uebergabe.HaeufigkeitenParameter.Temperaturzone = zone;
                }

                if (int.TryParse(antwortRohdaten.Daten.Truebungszone, out zone))
                {
                    uebergabe.HaeufigkeitenParameter.Truebungszone = new Galnelio.WetterdatenSynthese.Truebungszone(zone);
                }

                double zeitzone;
                // Parsed with the current culture, so which decimal separator is accepted depends
                // on that culture.
                if (double.TryParse(antwortRohdaten.Daten.Zeitzone, out zeitzone))
                {
                    uebergabe.HaeufigkeitenParameter.Zeitzone = zeitzone;
                }

                p_UebergabeParams[parameter.Key] = uebergabe;
            }

            // Reached only when every lookup succeeded and each sub-generator got an entry.
            return true;
        }
        #endregion
    }
}
