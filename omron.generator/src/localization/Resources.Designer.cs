// Übersetzte Texte des Moduls Generator (neutral englisch, Resources.de.resx deutsch).
namespace omron.generator.localization
{
    /// <summary>
    /// Stark typisierte Ressourcenklasse zu Resources.resx.
    /// </summary>
    public class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal Resources()
        {
        }

        /// <summary>Der ResourceManager dieser Klasse.</summary>
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    resourceMan = new global::System.Resources.ResourceManager("omron.generator.localization.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
    }
}
