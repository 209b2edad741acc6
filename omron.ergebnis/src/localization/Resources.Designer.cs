namespace omron.ergebnis.localization {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Stark typisierte Ressourcenklasse zu Resources.resx (neutral englisch) und Resources.de.resx (deutsch).
    /// Die Texte der Ansichten werden über TranslationData mit ihrem Schlüssel gelesen.
    /// </summary>
    internal class Resources {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal static ResourceManager ResourceManager {
            get {
                if (ReferenceEquals(resourceMan, null))
                    resourceMan = new ResourceManager("omron.ergebnis.localization.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string Diagramm_Limit {
            get { return ResourceManager.GetString("Diagramm_Limit", resourceCulture); }
        }

        internal static string Diagramm_Rated {
            get { return ResourceManager.GetString("Diagramm_Rated", resourceCulture); }
        }

        internal static string Nachverschaltung_MPPT {
            get { return ResourceManager.GetString("Nachverschaltung_MPPT", resourceCulture); }
        }
    }
}
