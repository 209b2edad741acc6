using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.shell.data;

namespace omron.shell.services
{
    /// <summary>
    /// Speichert und lädt die Einstellungen des Programms (Sprache, Proxy des Updatedienstes,
    /// Wechselrichterfilter) als XML-Datei über den IFileAccessService.
    /// </summary>
    public class ShellService : IShellService
    {
        private readonly IUnityContainer m_Container;
        private readonly IEventAggregator m_EventAggregator;
        private IKonfiguration m_Konfiguration;

        public ShellService(IUnityContainer p_Container, IEventAggregator p_EventAggregator)
        {
            m_Container = p_Container;
            m_EventAggregator = p_EventAggregator;
            KonfigurationsPfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                              Produkt, "Konfiguration.xml");
        }

        /// <summary>
        /// Der Produktname der Shell (AssemblyProduct).
        /// </summary>
        public static string Produkt
        {
            get
            {
                var attribute = (AssemblyProductAttribute)Attribute.GetCustomAttribute(typeof(ShellService).Assembly, typeof(AssemblyProductAttribute));
                return attribute != null ? attribute.Product : typeof(ShellService).Assembly.GetName().Name;
            }
        }

        /// <summary>
        /// Die Datei der Einstellungen.
        /// </summary>
        public string KonfigurationsPfad { get; set; }

        public IKonfiguration GetKonfiguration()
        {
            if (m_Konfiguration == null)
            {
                m_Konfiguration = m_Container.Resolve<IKonfiguration>();
                m_Konfiguration.UICulture = Thread.CurrentThread.CurrentUICulture.Name;
            }
            return m_Konfiguration;
        }

        /// <summary>
        /// Übernimmt die aktuelle Sprache und die Proxyeinstellungen des Updatedienstes und schreibt
        /// die Einstellungen; true, wenn die Datei geschrieben wurde.
        /// </summary>
        public bool SaveKonfiguration()
        {
            IKonfiguration konfiguration = GetKonfiguration();
            konfiguration.UICulture = Thread.CurrentThread.CurrentUICulture.Name;
            if (m_Container.IsRegistered<IUpdateService>())
            {
                IProxyM proxy = m_Container.Resolve<IUpdateService>().GetProxyModel();
                konfiguration.UseProxy = proxy.UseProxy;
                konfiguration.ProxyHost = proxy.ProxyHost;
                konfiguration.ProxyPort = proxy.ProxyPort;
                konfiguration.ProxyUser = proxy.ProxyUser;
                konfiguration.ProxyPass = proxy.ProxyPass;
            }
            IAntwortObjekt antwort = m_Container.Resolve<IFileAccessService>().Serialize(konfiguration, KonfigurationsPfad);
            return antwort.Erfolgreich;
        }

        /// <summary>
        /// Liest die gespeicherten Einstellungen (fehlt die Datei, bleiben die bisherigen), setzt die
        /// Sprache und gibt den Proxy an den Updatedienst.
        /// </summary>
        /// <param name="p_Loaded">true, wenn das Hauptfenster geladen ist: dann erfahren auch die
        /// Ansichten (Flaggen, Menü) die Sprache über SpracheChangedEvent.</param>
        public void LoadKonfiguration(bool p_Loaded = false)
        {
            IAntwortObjekt<Konfiguration> antwort = m_Container.Resolve<IFileAccessService>().Deserialize<Konfiguration>(KonfigurationsPfad);
            if (antwort.Erfolgreich)
            {
                m_Konfiguration = antwort.Daten;
                if (m_Container.IsRegistered<IUpdateService>())
                {
                    IProxyM proxy = m_Container.Resolve<IProxyM>();
                    proxy.UseProxy = m_Konfiguration.UseProxy;
                    proxy.ProxyHost = m_Konfiguration.ProxyHost;
                    proxy.ProxyPort = m_Konfiguration.ProxyPort;
                    proxy.ProxyUser = m_Konfiguration.ProxyUser;
                    proxy.ProxyPass = m_Konfiguration.ProxyPass;
                    m_Container.Resolve<IUpdateService>().SetProxyModel(proxy);
                }
            }

            IKonfiguration konfiguration = GetKonfiguration();
            if (!string.IsNullOrEmpty(konfiguration.UICulture))
            {
                CultureInfo kultur = new CultureInfo(konfiguration.UICulture);
                Thread.CurrentThread.CurrentUICulture = kultur;
                if (p_Loaded)
                {
                    m_EventAggregator.GetEvent<SpracheChangedEvent>().Publish(kultur);
                }
            }
        }
    }
}
