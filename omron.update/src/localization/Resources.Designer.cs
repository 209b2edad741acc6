namespace omron.update.localization {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Stark typisierte Ressourcenklasse zu Resources.resx (neutral englisch) und Resources.de.resx (deutsch).
    /// </summary>
    internal class Resources {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal static ResourceManager ResourceManager {
            get {
                if (ReferenceEquals(resourceMan, null))
                    resourceMan = new ResourceManager("omron.update.localization.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string UpdateDialog_Titel {
            get { return ResourceManager.GetString("UpdateDialog_Titel", resourceCulture); }
        }

        internal static string ProxyDialog_Titel {
            get { return ResourceManager.GetString("ProxyDialog_Titel", resourceCulture); }
        }

        internal static string Update_ProgrammUpdateInstallieren {
            get { return ResourceManager.GetString("Update_ProgrammUpdateInstallieren", resourceCulture); }
        }

        internal static string Update_ProgrammUpdateInstallierenTitel {
            get { return ResourceManager.GetString("Update_ProgrammUpdateInstallierenTitel", resourceCulture); }
        }

        internal static string Update_ProgrammUpdateHinterlegt {
            get { return ResourceManager.GetString("Update_ProgrammUpdateHinterlegt", resourceCulture); }
        }

        internal static string Update_ProgrammUpdateHinterlegtTitel {
            get { return ResourceManager.GetString("Update_ProgrammUpdateHinterlegtTitel", resourceCulture); }
        }

        internal static string ProgrammUpdate_Starte {
            get { return ResourceManager.GetString("ProgrammUpdate_Starte", resourceCulture); }
        }

        internal static string ProgrammUpdate_Ende {
            get { return ResourceManager.GetString("ProgrammUpdate_Ende", resourceCulture); }
        }

        internal static string DatenbankUpdate_Starte {
            get { return ResourceManager.GetString("DatenbankUpdate_Starte", resourceCulture); }
        }

        internal static string DatenbankUpdate_Ende {
            get { return ResourceManager.GetString("DatenbankUpdate_Ende", resourceCulture); }
        }

        internal static string Update_StarteDownload {
            get { return ResourceManager.GetString("Update_StarteDownload", resourceCulture); }
        }

        internal static string Update_DownloadFehlerhaft {
            get { return ResourceManager.GetString("Update_DownloadFehlerhaft", resourceCulture); }
        }

        internal static string Update_DownloadErfolgreich {
            get { return ResourceManager.GetString("Update_DownloadErfolgreich", resourceCulture); }
        }

        internal static string Update_Programm {
            get { return ResourceManager.GetString("Update_Programm", resourceCulture); }
        }

        internal static string Update_Datenbank {
            get { return ResourceManager.GetString("Update_Datenbank", resourceCulture); }
        }

        internal static string Update_VersionLokal {
            get { return ResourceManager.GetString("Update_VersionLokal", resourceCulture); }
        }

        internal static string Update_VersionOnline {
            get { return ResourceManager.GetString("Update_VersionOnline", resourceCulture); }
        }

        internal static string Update_DatenbankenInstalliert {
            get { return ResourceManager.GetString("Update_DatenbankenInstalliert", resourceCulture); }
        }

        internal static string Update_DatenbankenVerfuegbar {
            get { return ResourceManager.GetString("Update_DatenbankenVerfuegbar", resourceCulture); }
        }

        internal static string Update_Aktualisieren {
            get { return ResourceManager.GetString("Update_Aktualisieren", resourceCulture); }
        }

        internal static string Button_Ok {
            get { return ResourceManager.GetString("Button_Ok", resourceCulture); }
        }

        internal static string Button_Abbrechen {
            get { return ResourceManager.GetString("Button_Abbrechen", resourceCulture); }
        }

        internal static string Button_Proxy {
            get { return ResourceManager.GetString("Button_Proxy", resourceCulture); }
        }

        internal static string Proxy_Verwenden {
            get { return ResourceManager.GetString("Proxy_Verwenden", resourceCulture); }
        }

        internal static string Proxy_Host {
            get { return ResourceManager.GetString("Proxy_Host", resourceCulture); }
        }

        internal static string Proxy_Port {
            get { return ResourceManager.GetString("Proxy_Port", resourceCulture); }
        }

        internal static string Proxy_Benutzer {
            get { return ResourceManager.GetString("Proxy_Benutzer", resourceCulture); }
        }

        internal static string Proxy_Passwort {
            get { return ResourceManager.GetString("Proxy_Passwort", resourceCulture); }
        }
    }
}
