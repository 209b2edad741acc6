/*
 * Drives the own-modules overview: a ListCollectionView over the model's module collection
 * supplies the current selection, and that selection enables the edit and delete commands. New and
 * edit both hand a module to the overview service and navigate ModulverwaltungMainRegion to
 * PvModulBearbeitenV. Delete removes the module from the shared collection, which the service then
 * saves.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;

namespace omron.verwaltung.viewmodels
{
    /// <summary>
    /// Übersicht der eigenen PV-Module: neu, bearbeiten, löschen und schließen; bearbeitet wird
    /// in PvModulBearbeitenV in derselben Region.
    /// </summary>
    internal class PvModulUebersichtVm : NotificationObject, IPvModulUebersichtVm
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IRegionManager m_RegionManager;
        private readonly IPvModulUebersichtService m_DataService;
        private readonly IPvModulUebersichtM m_Model;
        private ICollectionView m_ModuleView;
        private readonly DelegateCommand m_NeuCommand;
        private readonly DelegateCommand m_BearbeitenCommand;
        private readonly DelegateCommand m_LoeschenCommand;
        private readonly DelegateCommand<object> m_SchliessenCommand;
        private readonly DelegateCommand<object> m_SelectionChangedCommand;

        public PvModulUebersichtVm(IUnityContainer p_UnityContainer, IRegionManager p_RegionManager, IPvModulUebersichtService p_DataService)
        {
            m_UnityContainer = p_UnityContainer;
            m_RegionManager = p_RegionManager;
            m_DataService = p_DataService;
            // The model is the service's cached instance, so changes made here reach the service's
            // change handler.
            m_Model = m_DataService.GetModel();

            m_NeuCommand = new DelegateCommand(ExecuteNeu);
            m_BearbeitenCommand = new DelegateCommand(ExecuteBearbeiten, IstModulGewaehlt);
            m_LoeschenCommand = new DelegateCommand(ExecuteLoeschen, IstModulGewaehlt);
            m_SchliessenCommand = new DelegateCommand<object>(ExecuteSchliessen);
            m_SelectionChangedCommand = new DelegateCommand<object>(p_Item => AuswahlGeaendert());

            ModuleView = new ListCollectionView(m_Model.Module);
        }

        public ICollectionView ModuleView
        {
            get { return m_ModuleView; }
            set
            {
                // The old view's handler is detached so a replaced view no longer refreshes the
                // commands.
                if (m_ModuleView != null)
                {
                    m_ModuleView.CurrentChanged -= ModuleViewCurrentChanged;
                }
                m_ModuleView = value;
                if (m_ModuleView != null)
                {
                    m_ModuleView.CurrentChanged += ModuleViewCurrentChanged;
                }
                RaisePropertyChanged(() => ModuleView);
            }
        }

        public ICommand NeuCommand
        {
            get { return m_NeuCommand; }
        }

        public ICommand BearbeitenCommand
        {
            get { return m_BearbeitenCommand; }
        }

        public ICommand LoeschenCommand
        {
            get { return m_LoeschenCommand; }
        }

        /// <summary>
        /// Parameter: das Fenster der Modulverwaltung.
        /// </summary>
        public ICommand SchliessenCommand
        {
            get { return m_SchliessenCommand; }
        }

        public ICommand SelectionChangedCommand
        {
            get { return m_SelectionChangedCommand; }
        }

        private IPvModulM GewaehltesModul
        {
            // The result is null when there is no view, no current item, or a current item that is
            // not a module.
            get { return m_ModuleView != null ? m_ModuleView.CurrentItem as IPvModulM : null; }
        }

        private bool IstModulGewaehlt()
        {
            return GewaehltesModul != null;
        }

        private void ModuleViewCurrentChanged(object p_Sender, EventArgs p_E)
        {
            AuswahlGeaendert();
        }

        private void AuswahlGeaendert()
        {
            // Both commands re-query IstModulGewaehlt, which enables or disables them after each
            // selection change.
            m_BearbeitenCommand.RaiseCanExecuteChanged();
            m_LoeschenCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Ein neues Modul bekommt die nächste freie Nummer ab 8000.
        /// </summary>
        private void ExecuteNeu()
        {
            IPvModulM modul = m_UnityContainer.Resolve<IPvModulM>();
            // Starting at 7999 makes the first number 8000. Numeric ArtNr values above that raise
            // the base, and others are ignored: "8000", "8005", "abc" and "120" give 8006. A
            // module numbered int.MaxValue makes the addition wrap to int.MinValue.
            int nummer = 7999;
            foreach (IPvModulM vorhanden in m_Model.Module)
            {
                int wert;
                if (int.TryParse(vorhanden.ArtNr, NumberStyles.Integer, CultureInfo.InvariantCulture, out wert) && wert > nummer)
                {
                    nummer = wert;
                }
            }
            modul.ArtNr = (nummer + 1).ToString(CultureInfo.InvariantCulture);
            // The result stays null, so the new module only enters the list once a true result is
            // set for it.
            m_DataService.SetBearbeitetesModel(modul);
            m_RegionManager.RequestNavigate("ModulverwaltungMainRegion", "PvModulBearbeitenV");
        }

        /// <summary>
        /// Bearbeitet wird eine Kopie, damit Abbrechen das Modul in der Liste unverändert lässt.
        /// </summary>
        private void ExecuteBearbeiten()
        {
            IPvModulM gewaehlt = GewaehltesModul;
            if (gewaehlt == null)
            {
                return;
            }
            // The copy keeps the ArtNr, so a saved edit replaces the original entry in the
            // service's list.
            m_DataService.SetBearbeitetesModel(Kopiere(gewaehlt));
            m_RegionManager.RequestNavigate("ModulverwaltungMainRegion", "PvModulBearbeitenV");
        }

        private void ExecuteLoeschen()
        {
            IPvModulM gewaehlt = GewaehltesModul;
            if (gewaehlt != null)
            {
                // Removing from the shared collection makes the service save the list and announce
                // the change.
                m_Model.Module.Remove(gewaehlt);
            }
        }

        private void ExecuteSchliessen(object p_Fenster)
        {
            Window fenster = p_Fenster as Window;
            if (fenster != null)
            {
                fenster.Close();
            }
        }

        private IPvModulM Kopiere(IPvModulM p_Modul)
        {
            // The copy is made by an XML round trip. Both the module and the fresh instance must
            // implement IXmlSerializable, or the casts throw InvalidCastException.
            using (MemoryStream ms = new MemoryStream())
            {
                // The module's elements are written inside a PvModul wrapper element. Disposing
                // the writer flushes them, and the stream stays open because the writer does not
                // close its output by default.
                using (XmlWriter writer = XmlWriter.Create(ms))
                {
                    writer.WriteStartElement("PvModul");
                    ((IXmlSerializable)p_Modul).WriteXml(writer);
                    writer.WriteEndElement();
                }
                // Without rewinding, the reader would start at the end of the stream and read
                // nothing.
                ms.Seek(0, SeekOrigin.Begin);
                IPvModulM kopie = m_UnityContainer.Resolve<IPvModulM>();
                using (XmlReader reader = XmlReader.Create(ms))
                {
                    // MoveToContent skips any XML declaration and stops on the wrapper element,
                    // where ReadXml starts reading.
                    reader.MoveToContent();
                    ((IXmlSerializable)kopie).ReadXml(reader);
                }
                return kopie;
            }
        }
    }
}
