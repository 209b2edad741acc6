/*
 * Turns the connection chosen for the results into a table of per-tracker voltage and current
 * checks, and keeps the displayed temperature limits current. When a connection is chosen, the
 * view model reads the minimum and maximum temperatures and replaces the model's tracker list. It
 * then fills one model row per inverter tracker with string voltages and currents from the
 * service, inverter limits, and an optional middle value from the inverter database. Finally it
 * publishes either a warning or an OK event. Navigation to the results screen only copies the
 * temperature limits into the model, and the list property wraps model rows into view model rows
 * whenever it is read.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.ergebnis.localization;
using Galnelio.Artikel;
using Galnelio.Auslegung;
using Galnelio.Common.Data;
using CultureInfo = System.Globalization.CultureInfo;
using Container = Galnelio.Common.Data.Container;

namespace omron.ergebnis.viewmodels
{
    /// <summary>
    /// Builds one voltage and current check row per tracker of the chosen inverter and publishes a
    /// warning when any limit is broken.
    /// </summary>
    internal class ErgebnisVerschaltungVm : NotificationObject, IErgebnisVerschaltungVm
    {
        private readonly IErgebnisVerschaltungService m_DataService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Model obtained once from the service; it holds the tracker rows and the temperature
        /// limits that the display properties read.
        /// </summary>
        private readonly IErgebnisVerschaltungM m_Model;
        /// <summary>
        /// A single collection instance is returned on every read of MpptListe, so bindings keep
        /// one collection object while its contents are refilled.
        /// </summary>
        private readonly ObservableCollection<IMpptVm> m_MpptListe = new ObservableCollection<IMpptVm>();

        public ErgebnisVerschaltungVm(IErgebnisVerschaltungService p_DataService, IEventAggregator p_EventAggregator, IVerwaltungsService p_VerwaltungsService, IUnityContainer p_UnityContainer)
        {
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;
            m_VerwaltungsService = p_VerwaltungsService;
            m_UnityContainer = p_UnityContainer;
            m_Model = m_DataService.GetModel();
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
            m_EventAggregator.GetEvent<NavigatedToErgebnisOverflaecheEvent>().Subscribe(NavigatedTo);
            m_EventAggregator.GetEvent<VerschaltungGewaehltEvent>().Subscribe(VerschaltungGewaehlt);
        }

        private void VerschaltungGewaehlt(Verschaltung p_Verschaltung)
        {
            // Temperatures are read again for each selection rather than taken from m_Model, so
            // the checks use the current settings even if NavigatedTo has not run since they
            // changed.
            Tuple<Double, Double> minMaxTemp = m_VerwaltungsService.GetMinMaxTemperatur();
            double temperaturMin = minMaxTemp.Item1;
            double temperaturMax = minMaxTemp.Item2;
            // The list is replaced before the null check, so a null connection leaves an empty
            // table.
            m_Model.MpptListe = new ObservableCollection<IMpptM>();
            if (p_Verschaltung == null)
            {
                // On a null connection the method returns before any warning event, so the
                // previously published warning state stays as it was.
                RaisePropertyChanged(string.Empty);
                return;
            }
            bool isWarning = false;

            // Tracker indexes run from 0 while display names count from 1.
            for (int i = 0; i < p_Verschaltung.Wechselrichter.AnzahlMppTracker; i++)
            {
                // A fresh model row is resolved for each tracker and is added to the list only
                // after all its values are set.
                IMpptM mppt = m_UnityContainer.Resolve<IMpptM>();
                mppt.Bezeichnung = Resources.Nachverschaltung_MPPT + " " + (i + 1).ToString(CultureInfo.CurrentUICulture);
                // Maximum DC current is strings times the module MPP current, e.g. 2 strings at
                // 8.5 A give 17 A.
                mppt.DcStromMax = p_Verschaltung.getStringsAmMPPT(i) * (double)p_Verschaltung.getPVModulAnMPPT(i).Impp_A;
                // All voltage calls use the same module and modules per string for this tracker;
                // only the temperature and the choice of GetUmpp or GetUoc differ.
                mppt.MppSpannungBei25Grad = m_DataService.GetUmpp(p_Verschaltung.getPVModulAnMPPT(i), 25,
                                                                  p_Verschaltung.getAnzahlModuleProStrangAnMPPT(i));
                // Despite the name this uses the configured minimum temperature, not a fixed -10
                // degrees.
                mppt.LeerlaufSpannungBeiMinus10Grad = m_DataService.GetUmpp(p_Verschaltung.getPVModulAnMPPT(i),
                                                                            temperaturMin,
                                                                            p_Verschaltung.getAnzahlModuleProStrangAnMPPT(i));
                mppt.MppSpannungBei70Grad = m_DataService.GetUmpp(p_Verschaltung.getPVModulAnMPPT(i), temperaturMax,
                                                                  p_Verschaltung.getAnzahlModuleProStrangAnMPPT(i));
                // This open-circuit voltage at the minimum temperature is the value tested against
                // the inverter's maximum DC voltage below.
                mppt.UocMinTemperatur = m_DataService.GetUoc(p_Verschaltung.getPVModulAnMPPT(i),
                                                             temperaturMin,
                                                             p_Verschaltung.getAnzahlModuleProStrangAnMPPT(i));

                decimal umppMaxDecimal = p_Verschaltung.Wechselrichter.UmppMax_V;
                double umppMaxDouble;
                // The decimal is formatted and parsed back in the same culture to get a double; on
                // failure the limit is 0.
                if (Double.TryParse(umppMaxDecimal.ToString(CultureInfo.CurrentCulture), out umppMaxDouble))
                {
                    mppt.UmppMax = umppMaxDouble;
                }
                else
                {
                    mppt.UmppMax = 0;
                }

                decimal umppMinDecimal = p_Verschaltung.Wechselrichter.UmppMin_V;
                double umppMinDouble;
                // TryParse leaves the out value at 0 on failure, so umppMinDouble used in the
                // check below matches the 0 stored in the row.
                if (Double.TryParse(umppMinDecimal.ToString(CultureInfo.CurrentCulture), out umppMinDouble))
                {
                    mppt.UmppMin = umppMinDouble;
                }
                else
                {
                    mppt.UmppMin = 0;
                }

                // Unlike the voltage limits, which apply to the whole inverter, the current limit
                // is read per tracker index.
                decimal idcMaxDecimal = p_Verschaltung.Wechselrichter.getIdcMax_A(i);
                double idcMaxDouble;
                if (Double.TryParse(idcMaxDecimal.ToString(CultureInfo.CurrentCulture),out idcMaxDouble))
                {
                    mppt.IdcMax = idcMaxDouble;   
                }
                else
                {
                    mppt.IdcMax = 0;   
                }

                decimal udcMaxDecimal = p_Verschaltung.Wechselrichter.UdcMax_V;
                double udcMaxDouble;
                // If this parse fails, udcMaxDouble is 0, so any positive open-circuit voltage
                // meets the at-or-above condition below and raises the warning.
                if (Double.TryParse(udcMaxDecimal.ToString(CultureInfo.CurrentCulture), out udcMaxDouble))
                {
                    mppt.UdcMax = udcMaxDouble;
                }
                else
                {
                    mppt.UdcMax = 0;
                }
                
                // Mittleren Wert holen
                ICollection<Wechselrichter> wechselrichterDatenbank = m_VerwaltungsService.GetWechselrichterDatenbank();
                // SingleOrDefault throws if two database entries share the article number.
                Wechselrichter wechselrichter = wechselrichterDatenbank.SingleOrDefault(w => string.Equals(w.Artikelnummer.ArtikelnummerSolS, p_Verschaltung.Wechselrichter.Artikelnummer));
                if (wechselrichter != null)
                {
                    // mittleren Wert holen
                    if (wechselrichter.Container != null)
                    {
                        if (wechselrichter.Container.ContainsKey("ObereOrangeGrenzeMinimaleMPPSpannung"))
                        {
                            Container container = wechselrichter.Container["ObereOrangeGrenzeMinimaleMPPSpannung"];
                            double tmp;
                            // The container value is turned into text and parsed in the current
                            // culture; on a parse failure the middle value is left unchanged.
                            if (double.TryParse(container.Value.ToString(), out tmp))
                            {
                                mppt.UmppMiddleValue = tmp;
                            }        
                        }    
                    }
                    
                }

                // Any MPP voltage on or outside the inverter window, non-positive hot voltage,
                // current at or above its limit, or open-circuit voltage at or above the DC
                // maximum flags the whole connection.
                if (umppMinDouble >= mppt.MppSpannungBei25Grad || umppMaxDouble <= mppt.MppSpannungBei25Grad ||
                    umppMinDouble >= mppt.LeerlaufSpannungBeiMinus10Grad || umppMaxDouble <= mppt.LeerlaufSpannungBeiMinus10Grad ||
                    umppMinDouble >= mppt.MppSpannungBei70Grad || umppMaxDouble <= mppt.MppSpannungBei70Grad || 0 >= mppt.MppSpannungBei70Grad ||
                    idcMaxDouble <= mppt.DcStromMax || udcMaxDouble <= mppt.UocMinTemperatur)
                {
                    isWarning = true;
                }
                // Each row is added whether or not it breaks a limit, so the table shows every
                // tracker with its values.
                m_Model.MpptListe.Add(mppt);
            }
            if (isWarning)
            {
                // One warning is published for all trackers together, after the loop.
                m_EventAggregator.GetEvent<WarnungEvent>().Publish(Warnmeldung.Betriebsbereichsverletzug);
            }
            else
            {
                m_EventAggregator.GetEvent<WarnungEvent>().Publish(Warnmeldung.Ok);
            }
            // The empty name signals that all properties changed, which makes bindings read
            // MpptListe again and rebuild the rows from the new model list.
            RaisePropertyChanged(string.Empty);
        }

        private void NavigatedTo(object p_O)
        {
            // Only the model's temperature fields are updated here; the tracker rows are not
            // recalculated until the next connection is chosen.
            Tuple<Double, Double> minMaxTemp = m_VerwaltungsService.GetMinMaxTemperatur();
            m_Model.TemperaturMin = minMaxTemp.Item1;
            m_Model.TemperaturMax = minMaxTemp.Item2;
            RaisePropertyChanged(string.Empty);
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            TranslationManager.Instance.CurrentCulture = p_CultureInfo;
        }

        /// <summary>
        /// Rows are resolved from the container and given their model through SetModel, so each
        /// view model row reads its values from the matching model row.
        /// </summary>
        public ObservableCollection<IMpptVm> MpptListe
        {
            get
            {
                // Each read rebuilds the view-model rows from the model, so bound rows are new
                // objects after every change notice.
                m_MpptListe.Clear();
                foreach (IMpptM mpptM in m_Model.MpptListe)
                {
                    IMpptVm mppt = m_UnityContainer.Resolve<IMpptVm>();
                    mppt.SetModel(mpptM);
                    m_MpptListe.Add(mppt);
                }
                return m_MpptListe;
            }
        }

        public string TemperaturMin
        {
            get
            {
                // Formatted with the default numeric format in the UI culture, so -10.5 shows with
                // a comma in a German culture.
                return m_Model.TemperaturMin.ToString(CultureInfo.CurrentUICulture);
            }
        }

        public string TemperaturMax
        {
            get
            {
                return m_Model.TemperaturMax.ToString(CultureInfo.CurrentUICulture);
            }
        }
    }
}
