// Pfade und feste Werte des Moduls Verwaltung (nicht übersetzt).
namespace omron.verwaltung.Properties
{
    /// <summary>
    /// Stark typisierte Ressourcenklasse zu Resources.resx.
    /// </summary>
    public class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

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
                    resourceMan = new global::System.Resources.ResourceManager("omron.verwaltung.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>Überschreibt die UI-Sprache für alle Abfragen dieser Klasse.</summary>
        public static global::System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "StandortePfad".</summary>
        public static string StandortePfad
        {
            get { return ResourceManager.GetString("StandortePfad", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "WechselrichterDB".</summary>
        public static string WechselrichterDB
        {
            get { return ResourceManager.GetString("WechselrichterDB", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModulDB".</summary>
        public static string PvModulDB
        {
            get { return ResourceManager.GetString("PvModulDB", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PfadEigenePvModulDB".</summary>
        public static string PfadEigenePvModulDB
        {
            get { return ResourceManager.GetString("PfadEigenePvModulDB", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "DateiEndung".</summary>
        public static string DateiEndung
        {
            get { return ResourceManager.GetString("DateiEndung", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "NutzungsbedingungPfad".</summary>
        public static string NutzungsbedingungPfad
        {
            get { return ResourceManager.GetString("NutzungsbedingungPfad", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "HandbuchPfad".</summary>
        public static string HandbuchPfad
        {
            get { return ResourceManager.GetString("HandbuchPfad", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "ContactEmail".</summary>
        public static string ContactEmail
        {
            get { return ResourceManager.GetString("ContactEmail", resourceCulture); }
        }
    }
}
