using Microsoft.Practices.Unity;

namespace omron.verwaltung
{
    /// <summary>
    /// Hält den Container.
    /// </summary>
    class Container
    {
        /// <summary>
        /// Ermöglicht den Zugriff auf den nicht statischen unityContainer über den statischen Container.
        /// </summary>
        public static IUnityContainer UnityContainer { get; private set; }

        /// <summary>
        /// Initalisiert den Container.
        /// </summary>
        /// <param name="p_UnityContainer">Der gewünschte Container.</param>
        public static void InitContainer(IUnityContainer p_UnityContainer)
        {
            // This must run before any Generator is read from XML, because Generator.ReadXml
            // resolves its parts through this static property.
            UnityContainer = p_UnityContainer;
        }
    }
}
