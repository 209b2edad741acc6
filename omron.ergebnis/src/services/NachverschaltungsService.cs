using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.models;
using omron.contracts.services;

namespace omron.ergebnis.services
{
    /// <summary>
    /// Service zum Erstellen des NachverschaltungsModel
    /// </summary>
    internal class NachverschaltungsService : INachverschaltungsService
    {
        #region Felder
        private readonly IUnityContainer m_UnityContainer;
        #endregion


        #region Konstruktoren
        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="NachverschaltungsService"/> Klasse.
        /// </summary>
        /// <param name="p_UnityContainer">The p_ unity container.</param>
        public NachverschaltungsService(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
        }


        #endregion

        #region INachverschaltungsService Member

        /// <summary>
        /// Gets the model.
        /// </summary>
        /// <returns></returns>
        public INachverschaltungM GetModel()
        {
            return m_UnityContainer.Resolve<INachverschaltungM>();

        }

        #endregion INachverschaltungsService Member
    }
}
