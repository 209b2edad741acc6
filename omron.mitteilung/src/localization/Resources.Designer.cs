namespace omron.mitteilung.localization {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Stark typisierte Ressourcenklasse zu Resources.resx (neutral englisch) und Resources.de.resx (deutsch).
    /// Die Hilfe- und Warnungstexte werden über ResourceManager mit ihrem Schlüssel gelesen.
    /// </summary>
    internal class Resources {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal static ResourceManager ResourceManager {
            get {
                if (ReferenceEquals(resourceMan, null))
                    resourceMan = new ResourceManager("omron.mitteilung.localization.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string HilfeFensterTitel {
            get { return ResourceManager.GetString("HilfeFensterTitel", resourceCulture); }
        }
    }
}
