// Übersetzte Texte des Moduls Verwaltung (neutral englisch, Resources.de.resx deutsch).
namespace omron.verwaltung.localization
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
                    resourceMan = new global::System.Resources.ResourceManager("omron.verwaltung.localization.Resources", typeof(Resources).Assembly);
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

        /// <summary>Sucht eine Zeichenfolge ähnlich "DefaultProjektName".</summary>
        public static string DefaultProjektName
        {
            get { return ResourceManager.GetString("DefaultProjektName", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "DateiDialogFilter".</summary>
        public static string DateiDialogFilter
        {
            get { return ResourceManager.GetString("DateiDialogFilter", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "ProjektSpeichern".</summary>
        public static string ProjektSpeichern
        {
            get { return ResourceManager.GetString("ProjektSpeichern", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "ProjektSpeichernTitel".</summary>
        public static string ProjektSpeichernTitel
        {
            get { return ResourceManager.GetString("ProjektSpeichernTitel", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_ContactUrl".</summary>
        public static string About_ContactUrl
        {
            get { return ResourceManager.GetString("About_ContactUrl", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "FehlerPflichtfeld".</summary>
        public static string FehlerPflichtfeld
        {
            get { return ResourceManager.GetString("FehlerPflichtfeld", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "FehlerZahl".</summary>
        public static string FehlerZahl
        {
            get { return ResourceManager.GetString("FehlerZahl", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Datei".</summary>
        public static string Menue_Datei
        {
            get { return ResourceManager.GetString("Menue_Datei", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Neu".</summary>
        public static string Menue_Neu
        {
            get { return ResourceManager.GetString("Menue_Neu", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Oeffnen".</summary>
        public static string Menue_Oeffnen
        {
            get { return ResourceManager.GetString("Menue_Oeffnen", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Speichern".</summary>
        public static string Menue_Speichern
        {
            get { return ResourceManager.GetString("Menue_Speichern", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_SpeichernUnter".</summary>
        public static string Menue_SpeichernUnter
        {
            get { return ResourceManager.GetString("Menue_SpeichernUnter", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Drucken".</summary>
        public static string Menue_Drucken
        {
            get { return ResourceManager.GetString("Menue_Drucken", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Druckvorschau".</summary>
        public static string Menue_Druckvorschau
        {
            get { return ResourceManager.GetString("Menue_Druckvorschau", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Beenden".</summary>
        public static string Menue_Beenden
        {
            get { return ResourceManager.GetString("Menue_Beenden", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Extras".</summary>
        public static string Menue_Extras
        {
            get { return ResourceManager.GetString("Menue_Extras", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_PvModulVerwaltung".</summary>
        public static string Menue_PvModulVerwaltung
        {
            get { return ResourceManager.GetString("Menue_PvModulVerwaltung", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_InternetUpdate".</summary>
        public static string Menue_InternetUpdate
        {
            get { return ResourceManager.GetString("Menue_InternetUpdate", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Sprache".</summary>
        public static string Menue_Sprache
        {
            get { return ResourceManager.GetString("Menue_Sprache", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Hilfe".</summary>
        public static string Menue_Hilfe
        {
            get { return ResourceManager.GetString("Menue_Hilfe", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Handbuch".</summary>
        public static string Menue_Handbuch
        {
            get { return ResourceManager.GetString("Menue_Handbuch", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Menue_Info".</summary>
        public static string Menue_Info
        {
            get { return ResourceManager.GetString("Menue_Info", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_Titel".</summary>
        public static string About_Titel
        {
            get { return ResourceManager.GetString("About_Titel", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_Version".</summary>
        public static string About_Version
        {
            get { return ResourceManager.GetString("About_Version", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_Nutzungsbedingungen".</summary>
        public static string About_Nutzungsbedingungen
        {
            get { return ResourceManager.GetString("About_Nutzungsbedingungen", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_Website".</summary>
        public static string About_Website
        {
            get { return ResourceManager.GetString("About_Website", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "About_Email".</summary>
        public static string About_Email
        {
            get { return ResourceManager.GetString("About_Email", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "Modulverwaltung_Titel".</summary>
        public static string Modulverwaltung_Titel
        {
            get { return ResourceManager.GetString("Modulverwaltung_Titel", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Neu".</summary>
        public static string PvModul_Neu
        {
            get { return ResourceManager.GetString("PvModul_Neu", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Bearbeiten".</summary>
        public static string PvModul_Bearbeiten
        {
            get { return ResourceManager.GetString("PvModul_Bearbeiten", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Loeschen".</summary>
        public static string PvModul_Loeschen
        {
            get { return ResourceManager.GetString("PvModul_Loeschen", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Schliessen".</summary>
        public static string PvModul_Schliessen
        {
            get { return ResourceManager.GetString("PvModul_Schliessen", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Ok".</summary>
        public static string PvModul_Ok
        {
            get { return ResourceManager.GetString("PvModul_Ok", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Abbrechen".</summary>
        public static string PvModul_Abbrechen
        {
            get { return ResourceManager.GetString("PvModul_Abbrechen", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_ArtNr".</summary>
        public static string PvModul_ArtNr
        {
            get { return ResourceManager.GetString("PvModul_ArtNr", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Hersteller".</summary>
        public static string PvModul_Hersteller
        {
            get { return ResourceManager.GetString("PvModul_Hersteller", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Name".</summary>
        public static string PvModul_Name
        {
            get { return ResourceManager.GetString("PvModul_Name", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Zelltyp".</summary>
        public static string PvModul_Zelltyp
        {
            get { return ResourceManager.GetString("PvModul_Zelltyp", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MppLeistungW".</summary>
        public static string PvModul_MppLeistungW
        {
            get { return ResourceManager.GetString("PvModul_MppLeistungW", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MppSpannungV".</summary>
        public static string PvModul_MppSpannungV
        {
            get { return ResourceManager.GetString("PvModul_MppSpannungV", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MppStromA".</summary>
        public static string PvModul_MppStromA
        {
            get { return ResourceManager.GetString("PvModul_MppStromA", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_LeerlaufspannungStcV".</summary>
        public static string PvModul_LeerlaufspannungStcV
        {
            get { return ResourceManager.GetString("PvModul_LeerlaufspannungStcV", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_KurzschlussstromStcA".</summary>
        public static string PvModul_KurzschlussstromStcA
        {
            get { return ResourceManager.GetString("PvModul_KurzschlussstromStcA", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkLeerlaufspannungMvProK".</summary>
        public static string PvModul_TkLeerlaufspannungMvProK
        {
            get { return ResourceManager.GetString("PvModul_TkLeerlaufspannungMvProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkLeerlaufspannungProzentProK".</summary>
        public static string PvModul_TkLeerlaufspannungProzentProK
        {
            get { return ResourceManager.GetString("PvModul_TkLeerlaufspannungProzentProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkKurzschlussstromMaProK".</summary>
        public static string PvModul_TkKurzschlussstromMaProK
        {
            get { return ResourceManager.GetString("PvModul_TkKurzschlussstromMaProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkKurzschlussstromProzentProK".</summary>
        public static string PvModul_TkKurzschlussstromProzentProK
        {
            get { return ResourceManager.GetString("PvModul_TkKurzschlussstromProzentProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MppSpannungStcInitialV".</summary>
        public static string PvModul_MppSpannungStcInitialV
        {
            get { return ResourceManager.GetString("PvModul_MppSpannungStcInitialV", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MppStromStcInitialA".</summary>
        public static string PvModul_MppStromStcInitialA
        {
            get { return ResourceManager.GetString("PvModul_MppStromStcInitialA", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_LeerlaufspannungInititalV".</summary>
        public static string PvModul_LeerlaufspannungInititalV
        {
            get { return ResourceManager.GetString("PvModul_LeerlaufspannungInititalV", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_KurzschlussstromStcInitialA".</summary>
        public static string PvModul_KurzschlussstromStcInitialA
        {
            get { return ResourceManager.GetString("PvModul_KurzschlussstromStcInitialA", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkLeerlaufspannungInitialMvProK".</summary>
        public static string PvModul_TkLeerlaufspannungInitialMvProK
        {
            get { return ResourceManager.GetString("PvModul_TkLeerlaufspannungInitialMvProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkLeerlaufspannungInitialProzentProK".</summary>
        public static string PvModul_TkLeerlaufspannungInitialProzentProK
        {
            get { return ResourceManager.GetString("PvModul_TkLeerlaufspannungInitialProzentProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkKurzschlussstromInitialMaProK".</summary>
        public static string PvModul_TkKurzschlussstromInitialMaProK
        {
            get { return ResourceManager.GetString("PvModul_TkKurzschlussstromInitialMaProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_TkKurzschlussstromInitialProzentProK".</summary>
        public static string PvModul_TkKurzschlussstromInitialProzentProK
        {
            get { return ResourceManager.GetString("PvModul_TkKurzschlussstromInitialProzentProK", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_MaxSystemspannungV".</summary>
        public static string PvModul_MaxSystemspannungV
        {
            get { return ResourceManager.GetString("PvModul_MaxSystemspannungV", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Hoehe".</summary>
        public static string PvModul_Hoehe
        {
            get { return ResourceManager.GetString("PvModul_Hoehe", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Breite".</summary>
        public static string PvModul_Breite
        {
            get { return ResourceManager.GetString("PvModul_Breite", resourceCulture); }
        }

        /// <summary>Sucht eine Zeichenfolge ähnlich "PvModul_Tiefe".</summary>
        public static string PvModul_Tiefe
        {
            get { return ResourceManager.GetString("PvModul_Tiefe", resourceCulture); }
        }
    }
}
