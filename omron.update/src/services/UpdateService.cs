/*
 * Looks for newer program setup files and database files on a download server, downloads them in
 * the background, and applies them when the update dialog closes. ProgrammupdateVerfuegbar and
 * DatenbankupdateVerfuegbar first test the connection. They then fetch a version file or an MD5
 * list through the shared synchronous Client and set the Can… flags on the update model.
 * StartUpdate runs one BackgroundWorker for each chosen category: the database worker queues files
 * that are missing or whose MD5 differs and starts a chain of async downloads into a temp folder,
 * while the program worker starts the setup.exe download. When the dialog closes,
 * UpdateUebernehmen cancels downloads still running, copies finished databases into the DB folder
 * and reloads them, then offers to run the new setup or store it on the desktop. The m_DbGeladen
 * and m_ProgrammGeladen flags carry the result of the async completions to that final step.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Windows.Media.Animation;
using System.Timers;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.common;
using omron.contracts;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.update.localization;
using omron.update.views;
using Resources = omron.update.localization.Resources;
using Microsoft.Practices.Prism.Regions;

namespace omron.update.services {
    /// <summary>
    /// Holds download state across calls, so the workers, clients, queue and loaded flags below
    /// only mean something on the same instance that ran StartUpdate.
    /// </summary>
    public class UpdateService : IUpdateService {

        #region Konstanten
        /// <summary>
        /// Every server request goes to this single script, with the wanted file and folder passed
        /// as query parameters built by getCompleteHTTPString.
        /// </summary>
        private const string C_BASEURL = "http://updates.example/download.php";
        /// <summary>
        /// Server folder that holds both the database MD5 list (download.txt) and the database
        /// files themselves; it is sent as the folder parameter.
        /// </summary>
        private const string C_ORDNERDATENBANKEN = "datenbanken";
        private const string C_ORDNERSTANDORTE = "standorte";
        #endregion

        #region Felder
        private readonly IUnityContainer m_Container;
        private readonly IEventAggregator m_EventAggregator;
        private readonly ILoggerFacade m_Logger;

        /// <summary>
        /// Swapped by SetUpdateModel and re-resolved from the container at the end of
        /// UpdateUebernehmen, so the availability checks write their flags onto whichever instance
        /// is current at the time.
        /// </summary>
        private IUpdateM m_UpdateModel;
        /// <summary>
        /// Kept for the service's lifetime; SetProxyModel copies values into it instead of
        /// replacing it, so a reference handed out by GetProxyModel stays current.
        /// </summary>
        private readonly IProxyM m_ProxyModel;

        /// <summary>
        /// Synchronous client used only by the availability checks; created lazily through Client
        /// and rebuilt by InitClient whenever the proxy settings change.
        /// </summary>
        private WebClient m_Client;

        /// <summary>
        /// Per-category queue of file names still to download; only the Datenbank key is used,
        /// filled by UpdateDatenbank and drained from the front by downloadDatenbankUpdate.
        /// </summary>
        private readonly Dictionary<UpdateKategorie, List<string>> m_Updates;

        /// <summary>
        /// Keeps ShowUpdateDialog from opening a second dialog; reset in UpdateWindowClosed.
        /// </summary>
        private bool m_UpdateOpen;

        /// <summary>
        /// The worker only builds the queue and starts the first download; m_DbClient then drives
        /// the remaining downloads through its own completion events.
        /// </summary>
        private BackgroundWorker m_DbWorker;
        private WebClient m_DbClient;

        /// <summary>
        /// Like the database worker, this one only prepares the folder and starts the async setup
        /// download on m_ProgrammClient.
        /// </summary>
        private BackgroundWorker m_ProgrammWorker;
        private WebClient m_ProgrammClient;

        // in diesem Dialog fertig heruntergeladen
        private bool m_DbGeladen;
        /// <summary>
        /// Set by programm_DownloadFileCompleted only when the setup download ended with neither an
        /// error nor a cancellation; both flags are read and cleared in UpdateUebernehmen.
        /// </summary>
        private bool m_ProgrammGeladen;
        #endregion

        #region Eigenschaften

        /// <summary>
        /// Native connection-state query; only the boolean result is used and the description flags
        /// are ignored.
        /// </summary>
        [DllImport("wininet.dll")]
        private extern static bool InternetGetConnectedState(out int description, int ReservedValue);

        /// <summary>
        /// The first access builds the client with the proxy settings that apply at that moment.
        /// </summary>
        private WebClient Client {
            get {
                if (m_Client == null) InitClient();
                return m_Client;
            }
        }
        #endregion

        #region Konstruktor

        /// <summary>
        /// Resolves both models once; the proxy model stays fixed while the update model may be
        /// replaced later.
        /// </summary>
        public UpdateService(IUnityContainer p_Container, IEventAggregator p_EventAggregator, ILoggerFacade p_Logger) {
            m_Container = p_Container;
            m_EventAggregator = p_EventAggregator;
            m_Logger = p_Logger;
            m_UpdateModel = p_Container.Resolve<IUpdateM>();
            m_Updates = new Dictionary<UpdateKategorie, List<string>>();
            m_ProxyModel = p_Container.Resolve<IProxyM>();
        }
        #endregion

        #region Öffentliche Methoden
        /// <summary>
        /// A call while the dialog is already open returns at once.
        /// </summary>
        public void ShowUpdateDialog() {

            if (m_UpdateOpen) return;
            m_UpdateOpen = true;
            var dialogService = m_Container.Resolve<IModalDialogService>();
            // The same 500×255 size is passed for all three size arguments, so the dialog keeps a
            // fixed size.
            var dialogSize = new Size {Height = 255, Width = 500};

            // UpdateWindowClosed is the close callback, so updates are applied only when the
            // dialog closes, not when the downloads finish.
            dialogService.ShowDialog<IUpdateVm, TranslationData>(
                    m_Container.Resolve<UpdateV>(),
                    m_Container.Resolve<IUpdateVm>(), "UpdateDialog_Titel",
                    Application.Current.MainWindow.Icon, dialogSize,
                    dialogSize, dialogSize, UpdateWindowClosed);
        }

        /// <summary>
        /// Detaches the region manager from the closed window and refreshes regions before the
        /// downloaded updates are applied.
        /// </summary>
        private void UpdateWindowClosed(IUpdateVm p_UpdateVm, Window p_UpdateV) {
            m_UpdateOpen = false;
            RegionManager.SetRegionManager(p_UpdateV, null);
            RegionManager.UpdateRegions();
            UpdateUebernehmen();
        }

        // laufende Downloads abbrechen, fertig geladene Updates übernehmen
        internal void UpdateUebernehmen() {
            // These flags keep a download stopped here from being applied, even if its loaded flag
            // was set by an earlier run.
            var dbAbgebrochen = false;
            var programmAbgebrochen = false;
            // Staging folder for database files, the same folder UpdateDatenbank recreates and
            // downloadDatenbankUpdate fills.
            var dbUpdatePath = GetTempUpdatePath("DB");
            // After CancelAsync the loop waits until the client is idle, then deletes the staging
            // folder so no partial database file is copied later.
            if (m_DbClient != null && m_DbClient.IsBusy) {
                dbAbgebrochen = true;
                m_DbClient.CancelAsync();
                while (m_DbClient.IsBusy) ;
                Directory.Delete(dbUpdatePath, true);
            }
            // The program download is cancelled the same way; the partial setup.exe stays on disk
            // but is not offered because programmAbgebrochen is true.
            if (m_ProgrammClient != null && m_ProgrammClient.IsBusy) {
                programmAbgebrochen = true;
                m_ProgrammClient.CancelAsync();
                while (m_ProgrammClient.IsBusy) ;
            }

            // Applies databases only if the user chose them, nothing was cancelled here, and the
            // queue ran empty (m_DbGeladen is set only then).
            if (m_UpdateModel.UpdateDatenbank && !dbAbgebrochen && m_DbGeladen) {
                // heruntergeladene Datenbanken übernehmen
                if (Directory.Exists(dbUpdatePath)) {
                    // Each staged file overwrites the file of the same name in the DB folder.
                    foreach (var file in Directory.GetFiles(dbUpdatePath)) {
                        var fileInfo = new FileInfo(file);
                        fileInfo.CopyTo(Path.Combine(getDBPath(), fileInfo.Name), true);
                    }
                }
                // Under a wait cursor it reloads the databases, then the sites, and then publishes
                // DatenbankNeugeladenEvent with a null payload so listeners can refresh.
                using (CustomCursor.DoWaitCursor) {
                    var verwaltungsService = m_Container.Resolve<IVerwaltungsService>();
                    verwaltungsService.DatenbankenNeuladen();
                    var standortService = m_Container.Resolve<IStandortService>();
                    standortService.StandorteNeuladen();
                    m_EventAggregator.GetEvent<DatenbankNeugeladenEvent>().Publish(null);
                }
            }

            // Captured before the next line replaces the model, because the fresh instance would
            // not carry this session's choice.
            var updateProgramm = m_UpdateModel.UpdateProgramm && !programmAbgebrochen && m_ProgrammGeladen;
            m_UpdateModel = m_Container.Resolve<IUpdateM>();
            // Cleared so a later dialog applies only what it downloads itself.
            m_DbGeladen = m_ProgrammGeladen = false;
            if (updateProgramm) {
                // Same path downloadProgrammUpdate writes to; if the file is missing, nothing is
                // offered.
                var setupPath = Path.Combine(getAppDataPath(), "update", "setup.exe");
                if (!File.Exists(setupPath)) return;
                var result = MessageBox.Show(Resources.Update_ProgrammUpdateInstallieren, Resources.Update_ProgrammUpdateInstallierenTitel, MessageBoxButton.YesNo, MessageBoxImage.Question);
                // On Yes the application is shut down and the setup is started.
                if (result == MessageBoxResult.Yes) {
                    Application.Current.Shutdown();
                    Process.Start(setupPath);
                } else {
                    // Setup auf dem Desktop hinterlegen
                    var assembly = Assembly.GetEntryAssembly();
                    var assemblyName = new AssemblyName(assembly.FullName);
                    var target = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), string.Format("{0}_Setup.exe", assemblyName.Name));
                    // createPath creates any missing folders and an empty file at the target,
                    // because its last element has an extension; an empty result means that failed
                    // and nothing is copied.
                    target = createPath(target);
                    if (string.IsNullOrEmpty(target)) return;
                    // The copy runs once, 2 s later, on a System.Timers.Timer thread; the handler
                    // stops the timer first, and copy or message failures are logged instead of
                    // thrown.
                    var timer = new Timer(2000);
                    timer.Elapsed += (o, e) => {
                        try {
                            var elapsedTimer = o as Timer;
                            elapsedTimer.Stop();
                            File.Copy(setupPath, target, true);
                            MessageBox.Show(Resources.Update_ProgrammUpdateHinterlegt, Resources.Update_ProgrammUpdateHinterlegtTitel, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        } catch (Exception ex) {
                            m_Logger.Log(ex.Message, Category.Exception, Priority.Medium);
                        }
                    };
                    timer.Start();
                }
            }
        }

        /// <summary>
        /// Unlike the update dialog, no open-flag guard is kept here.
        /// </summary>
        public void ShowProxyDialog() {

            var dialogService = m_Container.Resolve<IModalDialogService>();
            var dialogSize = new Size { Height = 255, Width = 350 };

            // Three sizes are passed: 350×0, 350×300, and the 350×255 dialogSize.
            dialogService.ShowDialog<IProxyVm, TranslationData>(
                m_Container.Resolve<ProxyV>(),
                m_Container.Resolve<IProxyVm>(), "ProxyDialog_Titel",
                Application.Current.MainWindow.Icon,
                new Size(350, 0),
                new Size(350, 300),
                dialogSize, ProxyWindowClosed);
        }

        /// <summary>
        /// Only detaches regions; the proxy values themselves reach the service through
        /// SetProxyModel.
        /// </summary>
        private void ProxyWindowClosed(IProxyVm p_ProxyVm, Window p_ProxyV) {
            RegionManager.SetRegionManager(p_ProxyV, null);
            RegionManager.UpdateRegions();
        }

        public IProxyM GetProxyModel() {
            return m_ProxyModel;
        }

        /// <summary>
        /// Copies each proxy field into the kept instance, then rebuilds the shared client so the
        /// next check uses the new proxy; InitClient first waits for any request still running on
        /// the old client.
        /// </summary>
        public void SetProxyModel(IProxyM p_Model) {
            m_ProxyModel.ProxyHost = p_Model.ProxyHost;
            m_ProxyModel.ProxyPass = p_Model.ProxyPass;
            m_ProxyModel.ProxyPort = p_Model.ProxyPort;
            m_ProxyModel.UseProxy = p_Model.UseProxy;
            m_ProxyModel.ProxyUser = p_Model.ProxyUser;
            InitClient();
        }

        public IUpdateM GetUpdateModel() {
            return m_UpdateModel;
        }

        /// <summary>
        /// Replaces the reference; later checks and StartUpdate read and write this object.
        /// </summary>
        public void SetUpdateModel(IUpdateM p_Model) {
            m_UpdateModel = p_Model;
        }

        /// <summary>
        /// Without a connection, CanUpdateProgramm becomes false and no request is made.
        /// </summary>
        public void ProgrammupdateVerfuegbar() {
            if (!isInternetConnected()) {
                this.m_UpdateModel.CanUpdateProgramm = false;
                return;
            }
            ProgrammupdatePruefen();
        }

        // Programmupdate beim Server abfragen (nach der Verbindungsprüfung)
        internal void ProgrammupdatePruefen() {
            // With no folder, the query carries product, productversion and f=setup_version.txt.
            var url = getCompleteHTTPString("setup_version.txt");
            if (string.IsNullOrEmpty(url)) {
                this.m_UpdateModel.CanUpdateProgramm = false;
                return;
            }

            // Datei wird im Benutzerverzeichnis abgespeichert
            var pathToFile = Path.Combine(getAppDataPath(), "update", "version.txt");
            // Creates the update folder and an empty version.txt if missing; an empty result means
            // any step failed.
            pathToFile = createPathUnderAppdata(pathToFile);
            if (string.IsNullOrEmpty(pathToFile)) {
                this.m_UpdateModel.CanUpdateProgramm = false;
                return;
            }

            FileStream fs = null;
            StreamReader sr = null;
            try {
                Client.DownloadFile(new Uri(url), pathToFile);
                fs = new FileStream(pathToFile, FileMode.Open, FileAccess.Read, FileShare.Read);
                sr = new StreamReader(fs);
                var versionData = sr.ReadToEnd();
                this.m_UpdateModel.ProgrammVersionOnline = new Version(versionData);
                // lokale Version
                var assembly = Assembly.GetEntryAssembly();
                this.m_UpdateModel.ProgrammVersionLokal = new AssemblyName(assembly.FullName).Version;
                this.m_UpdateModel.CanUpdateProgramm = this.m_UpdateModel.ProgrammVersionOnline.CompareTo(
                        this.m_UpdateModel.ProgrammVersionLokal) > 0;
            } catch {
                this.m_UpdateModel.CanUpdateProgramm = false;
            } finally {
                if (sr != null) sr.Close();
                if (fs != null) fs.Close();
            }
        }

        /// <summary>
        /// Without a connection, CanUpdateDatenbank becomes false and no request is made.
        /// </summary>
        public void DatenbankupdateVerfuegbar() {
            if (!isInternetConnected()) {
                m_UpdateModel.CanUpdateDatenbank = false;
                return;
            }
            DatenbankupdatePruefen();
        }

        // Datenbankupdates beim Server abfragen (nach der Verbindungsprüfung)
        internal void DatenbankupdatePruefen() {
            //Alle Datenbanken im Benutzerverzeichnis
            var url = getCompleteHTTPString("download.txt", p_Folder: C_ORDNERDATENBANKEN);
            if (string.IsNullOrEmpty(url)) {
                m_UpdateModel.CanUpdateDatenbank = false;
                return;
            }

            // Datei wird im Benutzerverzeichnis abgespeichert
            var pathToFile = Path.Combine(getAppDataPath(), "update", "datenbank.txt");
            pathToFile = createPathUnderAppdata(pathToFile);
            if (string.IsNullOrEmpty(pathToFile)) {
                m_UpdateModel.CanUpdateDatenbank = false;
                return;
            }

            FileStream fs = null;
            StreamReader sr = null;
            // Runs before the try, so the DB folder must exist; it counts installed files matching
            // *.xml.zipenc.
            this.m_UpdateModel.DatenbankenInstalliert = Directory.GetFiles(Path.Combine(this.getAppDataPath(), "DB"), "*.xml.zipenc").Count();
            // Reset here because the loop below counts upward.
            m_UpdateModel.DatenbankenVerfuegbar = 0;
            try {
                Client.DownloadFile(new Uri(url), pathToFile);
                fs = new FileStream(pathToFile, FileMode.Open, FileAccess.Read, FileShare.Read);
                sr = new StreamReader(fs);

                var dbHash = new Hashtable();
                // Each line must be "<md5> <filename>" split on single spaces. For "AB12…
                // a.xml.zipenc" the key is a.xml.zipenc and the value is AB12…; lines with any
                // other number of parts, including names with spaces, are skipped.
                // DatenbankenVerfuegbar counts every valid line, duplicates included, but only the
                // first hash for a name is kept.
                while (sr.Peek() != -1) {
                    var text = sr.ReadLine().Trim();
                    if (string.IsNullOrEmpty(text)) continue;
                    var md5KeyPair = text.Split(' ');
                    if (md5KeyPair.Count() != 2) continue;
                    m_UpdateModel.DatenbankenVerfuegbar++;
                    if (!dbHash.ContainsKey(md5KeyPair[1]))
                        dbHash.Add(md5KeyPair[1], md5KeyPair[0]);
                }

                // Stops at the first listed file that is missing locally or whose MD5 differs,
                // ignoring case, and offers the update.
                var hashEnumerator = dbHash.GetEnumerator();
                while (hashEnumerator.MoveNext()) {
                    var pathToDB = Path.Combine(getDBPath(), hashEnumerator.Key.ToString());
                    if (!File.Exists(pathToDB)) {
                        m_UpdateModel.CanUpdateDatenbank = true;
                        return;
                    }
                    if (!string.Equals(getMD5FromFile(pathToDB), hashEnumerator.Value.ToString(), StringComparison.CurrentCultureIgnoreCase)) {
                        m_UpdateModel.CanUpdateDatenbank = true;
                        return;
                    }
                }

            } catch {
                // A failed download or read reports no database update.
                m_UpdateModel.CanUpdateDatenbank = false;
                return;
            } finally {
                if (sr != null) sr.Close();
                if (fs != null) fs.Close();
            }
            // Reached when every listed file exists with a matching hash, including when the list
            // has no valid lines.
            m_UpdateModel.CanUpdateDatenbank = false;
        }



        /// <summary>
        /// Workers are created only for the categories chosen in the current model and are started
        /// after both have been set up.
        /// </summary>
        public void StartUpdate() {
            if (m_UpdateModel.UpdateDatenbank) {
                m_DbWorker = new BackgroundWorker();
                m_DbWorker.WorkerReportsProgress = true;
                m_DbWorker.WorkerSupportsCancellation = true;
                m_DbWorker.DoWork += UpdateDatenbank;
                m_DbWorker.RunWorkerCompleted += DbWorkerRunWorkerCompleted;
            }

            if (m_UpdateModel.UpdateProgramm) {
                m_ProgrammWorker = new BackgroundWorker();
                m_ProgrammWorker.WorkerReportsProgress = true;
                m_ProgrammWorker.WorkerSupportsCancellation = true;
                m_ProgrammWorker.DoWork += UpdateProgramm;
                m_ProgrammWorker.RunWorkerCompleted += ProgrammWorkerRunWorkerCompleted;
            }

            if (m_DbWorker != null) m_DbWorker.RunWorkerAsync();
            if (m_ProgrammWorker != null) m_ProgrammWorker.RunWorkerAsync();
        }
        #endregion

        #region Interne Methoden

        /// <summary>
        /// Waits until the old client is idle before replacing it. A proxy is set only when
        /// UseProxy is on and the host is non-empty and well formed; otherwise the client keeps its
        /// default proxy. Credentials are added only when a user name is given.
        /// </summary>
        private void InitClient() {
            if (m_Client != null)
                while (m_Client.IsBusy) ;

            m_Client = new WebClient();

            if (m_ProxyModel == null || !m_ProxyModel.UseProxy ||
                    string.IsNullOrEmpty(m_ProxyModel.ProxyHost) ||
                    !Uri.IsWellFormedUriString(m_ProxyModel.ProxyHost, UriKind.RelativeOrAbsolute))
                return;
            m_Client.Proxy = new WebProxy(m_ProxyModel.ProxyHost, m_ProxyModel.ProxyPort);
            if (!string.IsNullOrEmpty(m_ProxyModel.ProxyUser))
                m_Client.Proxy.Credentials = new NetworkCredential(m_ProxyModel.ProxyUser, m_ProxyModel.ProxyPass);
        }

        /// <summary>
        /// Each background download gets its own client, separate from the synchronous Client; this
        /// variant does not check the host format.
        /// </summary>
        private WebClient CreateClient() {
            var client = new WebClient();
            if (m_ProxyModel == null || !m_ProxyModel.UseProxy) return client;
            client.Proxy = new WebProxy(m_ProxyModel.ProxyHost, m_ProxyModel.ProxyPort);
            if (!string.IsNullOrEmpty(m_ProxyModel.ProxyUser))
                client.Proxy.Credentials = new NetworkCredential(m_ProxyModel.ProxyUser, m_ProxyModel.ProxyPass);
            return client;
        }

        //Prüft, ob eine Internetverbindung besteht
        private bool isInternetConnected() {
            try {
                // Funktionsaufruf
                int Description;
                var returnvalue = InternetGetConnectedState(out Description, 0);
                return returnvalue;
            } catch {
                return false;
            }
        }

        /// <summary>
        /// Builds the request URL. For example, p_File "sub\a.db" with folder "datenbanken" (and
        /// '\' as separator) gives folder=datenbanken/sub and f=a.db. Single() throws unless the
        /// entry assembly has exactly one AssemblyProductAttribute.
        /// </summary>
        private string getCompleteHTTPString(string p_File, string p_Folder = "") {
            // HTTP-Parameter
            var param = new Hashtable();
            var assembly = Assembly.GetEntryAssembly();
            var assemblyProduct = assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false)
                    .Cast<AssemblyProductAttribute>().Single();
            param.Add("product", assemblyProduct.Product); // Namen des Produktes
            param.Add("productversion", new AssemblyName(assembly.FullName).Version.ToString());

            //Welche Datei soll zurückgegeben werden?
            if (!string.IsNullOrEmpty(p_File) && p_File.Contains(Path.DirectorySeparatorChar)) {
                //der Unterordner wird vom normalen Ordnerparameter getrennt
                p_Folder = Path.Combine(p_Folder, p_File.Substring(0, p_File.LastIndexOf(Path.DirectorySeparatorChar)));
                p_Folder = p_Folder.Replace(Path.DirectorySeparatorChar, '/'); //PHP versteht nur '/' als Trennzeichen
                p_File = p_File.Substring(p_File.LastIndexOf(Path.DirectorySeparatorChar) + 1); //wir wollen nur den Dateinamen
            }
            // The folder parameter is left out when no folder is given.
            if (!string.IsNullOrEmpty(p_Folder)) param.Add("folder", p_Folder);
            param.Add("f", p_File);

            return getUrl(C_BASEURL, param);
        }

        /// <summary>
        /// Appends key=value&amp; for each entry and trims the final '&amp;'; for example, base
        /// plus {f=x} gives base?f=x. Hashtable order is not defined, so parameter order in the URL
        /// may vary.
        /// </summary>
        private string getUrl(string p_Base, Hashtable p_Params) {
            var url = p_Base;
            if (p_Params != null && p_Params.Count > 0) {
                url += "?";
                foreach (var key in p_Params.Keys) {
                    url += string.Format("{0}={1}&", key, p_Params[key]);
                }
            }
            return url.TrimEnd('&');
        }

        //Erstellt den Pfad. Jeweils in den Elementen des Pfades wird entweder eine Datei oder
        //ein Ordner angelegt
        private string createPath(string p_Path) {
            var createdPath = string.Empty;
            try {
                //erst ist relativer Pfad notwendig, dann ist weitere Verarbeitung möglich,
                //wichtig ist, dass der object Pfad, der rootedPath nicht enthält
                if (Path.IsPathRooted(p_Path)) {
                    createdPath = Path.GetPathRoot(p_Path);
                    p_Path = p_Path.Replace(createdPath, string.Empty).Trim(Path.DirectorySeparatorChar);
                }

                //Pfad erstellen
                var pathElements = p_Path.Split(Path.DirectorySeparatorChar).ToList();
                while (pathElements.Count > 0) {
                    createdPath = Path.Combine(createdPath, pathElements[0]);
                    if (pathElements.Count == 1 && Path.HasExtension(createdPath)) {
                        if (!File.Exists(createdPath)) {
                            var fs = File.Create(createdPath);
                            fs.Close();
                        }
                    } else {
                        if (!Directory.Exists(createdPath)) {
                            Directory.CreateDirectory(createdPath);
                        }
                    }
                    pathElements.RemoveAt(0);
                }
            } catch {
                return string.Empty;
            }
            return createdPath;
        }

        private string createPathUnderAppdata(string p_Path) {
            var createdPath = string.Empty;
            try {
                var appDataDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                if (p_Path.StartsWith(appDataDir))
                    p_Path = p_Path.Replace(appDataDir, string.Empty).Trim(Path.DirectorySeparatorChar);

                //Pfad erstellen
                var pathElements = p_Path.Split(Path.DirectorySeparatorChar).ToList();
                createdPath = appDataDir;
                while (pathElements.Count > 0) {
                    createdPath = Path.Combine(createdPath, pathElements[0]);
                    if (Path.HasExtension(createdPath)) {
                        if (!File.Exists(createdPath)) {
                            var fs = File.Create(createdPath);
                            fs.Close();
                        }
                    } else {
                        if (!Directory.Exists(createdPath)) {
                            Directory.CreateDirectory(createdPath);
                        }
                    }
                    pathElements.RemoveAt(0);
                }
            } catch {
                return string.Empty;
            }
            return createdPath;
        }

        /// <summary>
        /// Per-user base folder that holds the DB folder and the update staging folders.
        /// </summary>
        private string getAppDataPath() {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Omron", "PVsizingPro");
        }

        private string getDBPath() {
            return Path.Combine(getAppDataPath(), "DB");
        }

        private string GetTempUpdatePath(string p_Category) {
            return Path.Combine(getAppDataPath(), "update", p_Category);
        }

        /// <summary>
        /// Hashes the whole file through the reader's base stream and returns upper-case hex, 32
        /// characters for MD5; a missing file gives an empty string, which never equals a listed
        /// hash.
        /// </summary>
        private string getMD5FromFile(string p_FileName) {
            if (!File.Exists(p_FileName)) return string.Empty;
            var sr = new StreamReader(p_FileName);
            var md5 = MD5.Create();
            var hash = toHexString(md5.ComputeHash(sr.BaseStream), true);
            sr.Close();
            return hash.ToUpper();
        }

        /// <summary>
        /// "X2" formats each byte as two upper-case digits, for example 10 becomes 0A, so 16 bytes
        /// give 32 characters.
        /// </summary>
        private string toHexString(byte[] p_Bytes, bool p_LeadingZero) {
            var result = string.Empty;

            for (int i = 0; i < p_Bytes.Length; i++) {
                var hexDigit = p_Bytes[i].ToString("X2");
                if (p_LeadingZero && hexDigit.Length == 1) hexDigit = string.Format("0{0}", hexDigit);
                result += hexDigit;
            }

            return result;
        }

        #endregion

        #region Eventhandling

        #region DoWork/Completed/Callback

        #region Programmupdate

        /// <summary>
        /// Runs on the worker thread and checks for cancellation between steps; once it starts the
        /// async download, the worker completes while the download continues on m_ProgrammClient.
        /// </summary>
        public void UpdateProgramm(object p_Sender, DoWorkEventArgs p_E) {
            if (m_ProgrammWorker.CancellationPending) {
                p_E.Cancel = true;
                return;
            }

            var url = getCompleteHTTPString("setup.exe");
            if (string.IsNullOrEmpty(url))
                return;

            //pruefen, ob Ordner upload existiert ansonsten neu erstellen
            var uploadPath = Path.Combine(getAppDataPath(), "update", "setup.exe");
            // GetDirectoryName yields the update folder, so only folders are created here, not a
            // placeholder setup.exe.
            uploadPath = createPathUnderAppdata(Path.GetDirectoryName(uploadPath));
            if (m_ProgrammWorker.CancellationPending) {
                p_E.Cancel = true; return;
            }
            if (string.IsNullOrEmpty(uploadPath)) return;
            if (m_ProgrammWorker.CancellationPending) {
                p_E.Cancel = true;
                return;
            }

            downloadProgrammUpdate();
        }

        /// <summary>
        /// Passes a worker cancellation on to the program download client.
        /// </summary>
        private void ProgrammWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
            if (e.Cancelled) {
                m_ProgrammClient.CancelAsync();
            }
        }

        /// <summary>
        /// Creates a fresh client and publishes the start status twice: first with an empty name,
        /// then with "setup.exe" once the URL and folder are ready.
        /// </summary>
        private void downloadProgrammUpdate() {
            m_ProgrammClient = CreateClient();
            m_ProgrammClient.DownloadFileCompleted += programm_DownloadFileCompleted;
            m_ProgrammClient.DownloadProgressChanged += programm_DownloadProgressChanged;

            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Programm, true, string.Empty, false));

            // HTTP-URL
            var url = getCompleteHTTPString("setup.exe");
            if (string.IsNullOrEmpty(url))
                return;
            var uploadPath = Path.Combine(getAppDataPath(), "update", "setup.exe");
            if (string.IsNullOrEmpty(createPathUnderAppdata(Path.GetDirectoryName(uploadPath)))) return;

            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Programm, true, "setup.exe", false));

            // The user state "setup.exe" comes back as e.UserState in
            // programm_DownloadFileCompleted.
            m_ProgrammClient.DownloadFileAsync(new Uri(url), uploadPath, "setup.exe");
        }
        #endregion
        #region Datenbankupdate

        /// <summary>
        /// Passes a worker cancellation on to the database download client.
        /// </summary>
        private void DbWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
            if (e.Cancelled) {
                m_DbClient.CancelAsync();
            }
        }

        /// <summary>
        /// Reads the same MD5 list as DatenbankupdatePruefen, but queues every missing or differing
        /// file in m_Updates instead of stopping at the first. Reading and comparing stop early
        /// when cancellation is requested.
        /// </summary>
        public void UpdateDatenbank(object p_Sender, DoWorkEventArgs p_E) {
            m_DbWorker.ReportProgress(0);

            if (m_DbWorker.CancellationPending) {
                p_E.Cancel = true;
                return;
            }

            //Alle Datenbanken im Benutzerverzeichnis
            var url = getCompleteHTTPString("download.txt", p_Folder: C_ORDNERDATENBANKEN);
            if (string.IsNullOrEmpty(url)) return;

            // Datei wird im Benutzerverzeichnis abgespeichert
            var pathToFile = Path.Combine(getAppDataPath(), "update", "datenbank.txt");
            pathToFile = createPathUnderAppdata(pathToFile);
            if (string.IsNullOrEmpty(pathToFile)) return;

            // A separate client, so the synchronous Client used by the checks is not shared with
            // this worker thread.
            var db = CreateClient();
            FileStream fs = null;
            StreamReader sr = null;

            if (m_DbWorker.CancellationPending) {
                p_E.Cancel = true;
                return;
            }


            try {
                db.DownloadFile(new Uri(url), pathToFile);

                var dbHash = new Hashtable();
                fs = new FileStream(pathToFile, FileMode.Open, FileAccess.Read, FileShare.Read);
                sr = new StreamReader(fs);

                while (sr.Peek() != -1 && !m_DbWorker.CancellationPending) {
                    var text = sr.ReadLine().Trim();

                    //Eine zeile ist nur richtig, wenn und es nur MD5-HASH und Dateiname von uns sind.
                    if (string.IsNullOrEmpty(text)) continue;
                    var md5KeyPair = text.Split(' ');
                    if (md5KeyPair.Count() != 2) continue;

                    if (!dbHash.ContainsKey(md5KeyPair[1]))
                        dbHash.Add(md5KeyPair[1], md5KeyPair[0]);
                }

                var hashEnumerator = dbHash.GetEnumerator();
                // The queue is created once and kept across runs; new entries are appended.
                if (!m_Updates.ContainsKey(UpdateKategorie.Datenbank))
                    m_Updates.Add(UpdateKategorie.Datenbank, new List<string>());
                while (hashEnumerator.MoveNext() && !m_DbWorker.CancellationPending) {
                    var pathToDB = Path.Combine(getDBPath(), hashEnumerator.Key.ToString());
                    if (!File.Exists(pathToDB)) {
                        m_Updates[UpdateKategorie.Datenbank].Add(hashEnumerator.Key.ToString());
                        continue;
                    }
                    if (!string.Equals(getMD5FromFile(pathToDB), hashEnumerator.Value.ToString(), StringComparison.CurrentCultureIgnoreCase))
                        m_Updates[UpdateKategorie.Datenbank].Add(hashEnumerator.Key.ToString());
                }

                if (m_DbWorker.CancellationPending) {
                    p_E.Cancel = true;
                    return;
                }
                // Only when something needs downloading: the staging folder is recreated empty so
                // files from an earlier run are not copied later, and then the first download
                // starts.
                if (m_Updates[UpdateKategorie.Datenbank].Count > 0) {
                    if (m_DbWorker.CancellationPending) {
                        p_E.Cancel = true;
                        return;
                    }
                    m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Datenbank, true, string.Empty, false));
                    var dbPath = GetTempUpdatePath("DB");
                    if (Directory.Exists(dbPath))
                        Directory.Delete(dbPath, true);
                    Directory.CreateDirectory(dbPath);
                    if (m_DbWorker.CancellationPending) {
                        p_E.Cancel = true;
                        return;
                    }
                    downloadDatenbankUpdate();
                }
            } catch {
                return;
            } finally {
                if (sr != null) sr.Close();
                if (fs != null) fs.Close();
            }
        }

        /// <summary>
        /// Called once to start the chain and again from each completion. Each call takes the head
        /// of the queue and downloads it; an empty queue sets m_DbGeladen, publishes the finished
        /// status and disposes the client.
        /// </summary>
        private void downloadDatenbankUpdate() {
            if (m_DbClient == null) {
                m_DbClient = CreateClient();
                m_DbClient.DownloadFileCompleted += datenbank_DownloadFileCompleted;
                m_DbClient.DownloadProgressChanged += datenbank_DownloadProgressChanged;
            }

            // Datenbanken nur hinzufügen, wenn es Updates für diese gibt
            if (!m_Updates.ContainsKey(UpdateKategorie.Datenbank)) return;
            var update = m_Updates[UpdateKategorie.Datenbank].FirstOrDefault();
            if (!string.IsNullOrEmpty(update)) {
                m_Updates[UpdateKategorie.Datenbank].RemoveAt(0);
            } else {
                m_DbGeladen = true;
                m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Datenbank, false, string.Empty, false));
                m_DbClient.Dispose();
                return;
            }
            // HTTP-URL -> neuer Download (Nach Erfolg neue Methodenaufruf)
            var url = getCompleteHTTPString(update, p_Folder: C_ORDNERDATENBANKEN);
            if (string.IsNullOrEmpty(url)) return;
            var uploadPath = Path.Combine(GetTempUpdatePath("DB"), update);
            // Entries whose full path would fall outside the staging folder, such as names
            // containing "..\", are skipped and the next entry is taken.
            if (!Path.GetFullPath(uploadPath).StartsWith(Path.GetFullPath(GetTempUpdatePath("DB")) + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)) {
                downloadDatenbankUpdate();
                return;
            }
            // A name with subfolders gets those folders created under the staging folder.
            var path = createPathUnderAppdata(Path.GetDirectoryName(uploadPath));
            if (string.IsNullOrEmpty(path)) return;

            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Datenbank, true, update, false));
            // The file name is the user state, used by the completion handler to report the file
            // or delete it on error.
            m_DbClient.DownloadFileAsync(new Uri(url), uploadPath, update);
        }

        #endregion
        #endregion
        #region Download

        /// <summary>
        /// A cancelled download ends the chain. On error the partial file is deleted and the chain
        /// still moves on, so m_DbGeladen can be set even when some files failed; those files are
        /// then absent from the staging folder and are not copied.
        /// </summary>
        private void datenbank_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e) {
            if (e.Cancelled) return;
            bool hasError = e.Error != null;
            if (hasError) File.Delete(Path.Combine(GetTempUpdatePath("DB"), e.UserState.ToString()));
            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Datenbank, false, e.UserState.ToString(), hasError));
            downloadDatenbankUpdate();
        }

        /// <summary>
        /// Publishes the percentage of the current file, not of the whole queue.
        /// </summary>
        private void datenbank_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e) {
            m_EventAggregator.GetEvent<UpdateProgressChangedEvent>().Publish(new Tuple<UpdateKategorie, double>(UpdateKategorie.Datenbank, e.ProgressPercentage));
        }

        private void programm_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e) {
            m_EventAggregator.GetEvent<UpdateProgressChangedEvent>().Publish(new Tuple<UpdateKategorie, double>(UpdateKategorie.Programm, e.ProgressPercentage));
        }

        /// <summary>
        /// Publishes one status with the file name and error flag, then a final status with an
        /// empty name, and disposes the client that raised the event.
        /// </summary>
        private void programm_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e) {
            bool hasError = e.Error != null;
            m_ProgrammGeladen = !hasError && !e.Cancelled;
            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Programm, false, e.UserState.ToString(), hasError));
            m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Publish(new Tuple<UpdateKategorie, bool, string, bool>(UpdateKategorie.Programm, false, string.Empty, false));
            if (sender is WebClient)
                (sender as WebClient).Dispose();
        }
        #endregion
        #endregion
    }
}
