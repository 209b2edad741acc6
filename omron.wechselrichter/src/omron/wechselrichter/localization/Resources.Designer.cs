// Übersetzte Texte des Moduls Wechselrichter (neutral englisch, Resources.de.resx deutsch).
namespace omron.wechselrichter.localization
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
                    resourceMan = new global::System.Resources.ResourceManager("omron.wechselrichter.localization.Resources", typeof(Resources).Assembly);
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

        public static string Spalte_Name { get { return ResourceManager.GetString("Spalte_Name", resourceCulture); } }

        public static string Spalte_Nennleistung { get { return ResourceManager.GetString("Spalte_Nennleistung", resourceCulture); } }

        public static string Spalte_PvGeneratorLeistungMax { get { return ResourceManager.GetString("Spalte_PvGeneratorLeistungMax", resourceCulture); } }

        public static string Spalte_WirkungsgradMax { get { return ResourceManager.GetString("Spalte_WirkungsgradMax", resourceCulture); } }

        public static string Spalte_WirkungsgradEurop { get { return ResourceManager.GetString("Spalte_WirkungsgradEurop", resourceCulture); } }

        public static string Spalte_MppSpannungMin { get { return ResourceManager.GetString("Spalte_MppSpannungMin", resourceCulture); } }

        public static string Spalte_MppSpannungMax { get { return ResourceManager.GetString("Spalte_MppSpannungMax", resourceCulture); } }

        public static string Spalte_LeerlaufspannungMax { get { return ResourceManager.GetString("Spalte_LeerlaufspannungMax", resourceCulture); } }

        public static string Spalte_DcStromMax { get { return ResourceManager.GetString("Spalte_DcStromMax", resourceCulture); } }

        public static string Spalte_Einspeisephasen { get { return ResourceManager.GetString("Spalte_Einspeisephasen", resourceCulture); } }

        public static string Spalte_AnzahlMppt { get { return ResourceManager.GetString("Spalte_AnzahlMppt", resourceCulture); } }

        public static string Spalte_Schutzart { get { return ResourceManager.GetString("Spalte_Schutzart", resourceCulture); } }

        public static string Spalte_GalvanischeTrennung { get { return ResourceManager.GetString("Spalte_GalvanischeTrennung", resourceCulture); } }

        public static string Spalte_Datenblatt { get { return ResourceManager.GetString("Spalte_Datenblatt", resourceCulture); } }

        public static string Filter_AnzahlMppt { get { return ResourceManager.GetString("Filter_AnzahlMppt", resourceCulture); } }

        public static string Filter_Alle { get { return ResourceManager.GetString("Filter_Alle", resourceCulture); } }
    }
}
