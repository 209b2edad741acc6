/*
 * Serves the generator surface with a model and with stored settings. GetModel asks the Unity
 * container for a model object, and each load and save method passes its arguments straight to
 * IVerwaltungsService and returns that service's result unchanged. The class keeps no state of its
 * own beyond the two injected references, so what is saved, and where, is decided by the
 * management service. ModuleInit registers this service with a container-controlled lifetime, so
 * one instance and its two references are shared by all consumers of the container.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;
using omron.generator;
using omron.contracts.enums;
using omron.contracts.data;

namespace omron.generator.services
{
    /// <summary>
    /// Dienst für Generatoroberfläche
    /// </summary>
    internal class GeneratorOberflaecheService : IGeneratorOberflaecheService
    {
        #region Private Felder
        /// <summary>
        /// Used only by GetModel to build models on demand.
        /// </summary>
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Receives every load and save call; all settings persistence in this class goes through
        /// it.
        /// </summary>
        private readonly IVerwaltungsService m_VerwaltungsService;
        #endregion
        #region Konstruktor

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="p_UnityContainer"></param>
        /// <param name="p_VerwaltungsService"></param>
        public GeneratorOberflaecheService(IUnityContainer p_UnityContainer, IVerwaltungsService p_VerwaltungsService)
        {
            this.m_UnityContainer = p_UnityContainer;
            this.m_VerwaltungsService = p_VerwaltungsService;
        }
        #endregion

        #region IGeneratorOberflaecheService-Implementierung

        /// <summary>
        /// Liefert die zurückzugebende Instanz von IGeneratorOberflaecheM
        /// </summary>
        /// <returns></returns>
        public IGeneratorOberflaecheM GetModel()
        {
            // ModuleInit maps IGeneratorOberflaecheM without a lifetime manager, so each call
            // returns a new model rather than a shared one; callers that need a single model must
            // keep the reference.
            return m_UnityContainer.Resolve<IGeneratorOberflaecheM>();
        }

        /// <summary>
        /// Lädt den gespeicherten Standort
        /// </summary>
        /// <returns></returns>
        public string LadeStandort()
        {
            // Returns whatever the management service returns, with no default or conversion
            // applied here.
            return m_VerwaltungsService.LadeStandort();
        }

        /// <summary>
        /// Speichern eines Landes
        /// </summary>
        /// <param name="p_LandId"></param>
        public void SpeichereLand(string p_LandId)
        {
            // The id is forwarded unchanged; no validation or null check happens here.
            m_VerwaltungsService.SpeichereLand(p_LandId);
        }

        /// <summary>
        /// Lädt das gespeicherte Land
        /// </summary>
        /// <returns></returns>
        public string LadeLand()
        {
            return m_VerwaltungsService.LadeLand();
        }

        /// <summary>
        /// Speichert den saktuellen Projektnamen
        /// </summary>
        /// <param name="p_Projektname"></param>
        public void SpeichereProjektnamen(string p_Projektname)
        {
            m_VerwaltungsService.SpeichereProjektnamen(p_Projektname);
        }
        /// <summary>
        /// Lädt den aktuellen Projektnamen
        /// </summary>
        /// <returns></returns>
        public string LadeProjektnamen()
        {
            return m_VerwaltungsService.LadeProjektnamen();
        }

        /// <summary>
        /// Speichert einen ausgewählten PV-Modulstandort (Land)
        /// </summary>
        /// <param name="p_Standort"></param>
        public void SpeichereStandort(string p_Standort)
        {
            m_VerwaltungsService.SpeichereStandort(p_Standort);
        }

        /// <summary>
        /// Speichert einen Standort für den PV-Generator. Enthält landesspezifische Werte.
        /// </summary>
        /// <param name="p_Ort"></param>
        /// <param name="p_PhasenschieflastBeachten"></param>
        /// <param name="p_ModultemperaturMin"></param>
        /// <param name="p_ModultemperaturMax"></param>
        /// <param name="p_PhasenschieflastGlobal"></param>
        /// <param name="p_CosPhiArt"></param>
        /// <param name="p_CosPhi"></param>
        /// <param name="p_LeistungsverhaeltnisMin"></param>
        /// <param name="p_LeistungsverhaeltnisMax"></param>
        /// <param name="p_DenmarkKp100LOnly"></param>
        /// <param name="p_EinstrahlungsAnpassungMin"></param>
        /// <param name="p_EinstrahlungsAnpassungMax"></param>
        /// <param name="p_EinstrahlungsAnpassung"></param>
        public void SpeicherGeneratorStandort(string p_Ort, 
                                              bool p_PhasenschieflastBeachten,
                                              double p_ModultemperaturMin,
                                              double p_ModultemperaturMax,
                                              double p_PhasenschieflastGlobal,
                                              CosPhiArt p_CosPhiArt,
                                              double p_CosPhi, 
                                              double p_LeistungsverhaeltnisMin, 
                                              double p_LeistungsverhaeltnisMax, 
                                              bool p_DenmarkKp100LOnly, 
                                              double p_EinstrahlungsAnpassungMin, 
                                              double p_EinstrahlungsAnpassungMax,
                                              double p_EinstrahlungsAnpassung)
        {
            // All thirteen values are passed in the declared order. Several neighbouring
            // parameters share the double type (temperature, power ratio and irradiation
            // adjustment minimum and maximum), so a swapped argument here or in the receiving
            // signature still compiles.
            m_VerwaltungsService.SpeicherGeneratorStandort(p_Ort, 
                                                           p_PhasenschieflastBeachten, 
                                                           p_ModultemperaturMin, 
                                                           p_ModultemperaturMax, 
                                                           p_PhasenschieflastGlobal, 
                                                           p_CosPhiArt, 
                                                           p_CosPhi, 
                                                           p_LeistungsverhaeltnisMin, 
                                                           p_LeistungsverhaeltnisMax, 
                                                           p_DenmarkKp100LOnly, 
                                                           p_EinstrahlungsAnpassungMin, 
                                                           p_EinstrahlungsAnpassungMax,
                                                           p_EinstrahlungsAnpassung);
        }

        /// <summary>
        /// Speichert die Einstrahlungkorrektur
        /// </summary>
        /// <param name="p_EinstrahlungsAnpassung"></param>
        public void SpeichereEinstrahlungsAnpassung(double p_EinstrahlungsAnpassung)
        {
            // Forwards the single adjustment value; the same quantity is also part of the full
            // record sent by SpeicherGeneratorStandort.
            m_VerwaltungsService.SpeichereEinstrahlungsAnpassung(p_EinstrahlungsAnpassung);
        }

        /// <summary>
        /// Lädt den gespeicherten Generatorstandort
        /// </summary>
        public IGeneratorStandort LadeGeneratorStandort()
        {
            // The returned IGeneratorStandort comes straight from the management service; this
            // method neither copies nor caches it.
            return m_VerwaltungsService.LadeGeneratorStandort();
        }
        #endregion
    }
}
