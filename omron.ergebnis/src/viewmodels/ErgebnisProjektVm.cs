/*
 * Shows the totals of one Kombination as formatted strings for data binding. SetModel is the
 * central step: it fills the model from a Data Kombination and an Ertrag result, or zeroes all
 * totals when given null. It is reached through AuslegungAbgeschlossenEvent,
 * AktualisiereErgebnisProjektEvent and EinstrahlungAngepasstEvent. Power values are held in watts
 * and shown in kilowatts with two decimals. A yield-only visibility flag follows the land code,
 * which is read once at construction and again on each LandAuswahlChangedEvent.
 */
using System;
using System.Globalization;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using Galnelio.Auslegung;
using Galnelio.Auslegung.Kombination;

namespace omron.ergebnis.viewmodels
{
    internal class ErgebnisProjektVm : NotificationObject, IErgebnisProjektVm
    {
        private readonly IErgebnisProjektService m_DataService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IErgebnisOberflaecheService m_OberflaecheService;
        private readonly IErgebnisProjektM m_Model;
        /// <summary>
        /// Stays true until the constructor has compared the stored land code.
        /// </summary>
        private bool m_IsDeutschland = true;
        /// <summary>
        /// Only the non-null branch of SetModel assigns this field. It is null before the first
        /// Kombination arrives, and a later null Kombination keeps the previous text.
        /// </summary>
        private string m_AnzahlModuleProModulFeld;

        public ErgebnisProjektVm(IErgebnisProjektService p_DataService, IEventAggregator p_EventAggregator, IVerwaltungsService p_VerwaltungsService, IErgebnisOberflaecheService p_OberflaecheService)
        {
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;
            m_VerwaltungsService = p_VerwaltungsService;
            m_OberflaecheService = p_OberflaecheService;
            m_Model = m_DataService.GetModel();
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
            m_EventAggregator.GetEvent<GeneratorChangedEvent>().Subscribe(GeneratorChanged);
            m_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Subscribe(AuslegungAbgeschlossen);
            m_EventAggregator.GetEvent<AktualisiereErgebnisProjektEvent>().Subscribe(AktualisiereErgebnisProjektEvent);
            m_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Subscribe(OnLandChanged);
            m_EventAggregator.GetEvent<EinstrahlungAngepasstEvent>().Subscribe(EinstrahlungAngepasst);

            String land = m_VerwaltungsService.LadeLand();
            // LadeLand must return a non-null string here. The flag is true only when the code
            // equals the literal "10004".
            m_IsDeutschland = land.Equals("10004");
            RaisePropertyChanged(() => ErtragNurDeutschlandVisibility);
        }

        public string PvLeistungGesamt
        {
            get
            {
                // Divides watts by 1000 and formats with two decimals in the UI culture. For
                // example, 12340 W becomes "12.34" under an English culture and "12,34" under a
                // German one.
                return (m_Model.PvLeistungGesamt / 1000).ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                // The text is in kilowatts like the getter's; the model holds watts.
                m_Model.PvLeistungGesamt = Convert.ToDouble(value) * 1000;
                RaisePropertyChanged(() => PvLeistungGesamt);
            }
        }

        public string ScheinleistungGesamt
        {
            get
            {
                return (m_Model.ScheinleistungGesamt / 1000).ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.ScheinleistungGesamt = Convert.ToDouble(value) * 1000;
                RaisePropertyChanged(() => ScheinleistungGesamt);
            }
        }

        public string AcLeistungGesamt
        {
            get
            {
                return (m_Model.AcLeistungGesamt / 1000).ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.AcLeistungGesamt = Convert.ToDouble(value) * 1000;
                RaisePropertyChanged(() => AcLeistungGesamt);
            }
        }

        public string LeistungsverhaeltnisGesamt
        {
            get
            {
                // No scaling happens here, because SetModel already stores a percent value from
                // getLeistungsverhaeltnis_prozent.
                return m_Model.LeistungsverhaeltnisGesamt.ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.LeistungsverhaeltnisGesamt = Convert.ToDouble(value);
                RaisePropertyChanged(() => LeistungsverhaeltnisGesamt);
            }
        }

        public string ErtragGesamt
        {
            get
            {
                return m_Model.ErtragGesamt.ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.ErtragGesamt = Convert.ToDouble(value);
                RaisePropertyChanged(() => ErtragGesamt);
            }
        }

        public string ErtragSpezGesamt
        {
            get
            {
                return m_Model.ErtragSpezGesamt.ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.ErtragSpezGesamt = Convert.ToDouble(value);
                RaisePropertyChanged(() => ErtragSpezGesamt);
            }
        }

        public string UmsatzGesamt
        {
            get
            {
                return m_Model.UmsatzGesamt.ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.UmsatzGesamt = Convert.ToDouble(value);
                RaisePropertyChanged(() => UmsatzGesamt);
            }
        }

        public string PerformanceRatioGesamt
        {
            get
            {
                // SetModel has already multiplied the ratio by 100, so a ratio of 0.8 is stored as
                // 80 and shown as "80.00".
                return m_Model.PerformanceRatioGesamt.ToString("F2", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model.PerformanceRatioGesamt = Convert.ToDouble(value);
                RaisePropertyChanged(() => PerformanceRatioGesamt);
            }
        }

        public string CoZweiEmissionVermieden
        {
            get
            {
                // F0 rounds to a whole number, so 1234.6 is shown as "1235".
                return m_Model.CoZweiEmissionVermieden.ToString("F0", CultureInfo.CurrentUICulture);
            }
            set
            {
                m_Model .CoZweiEmissionVermieden = Convert.ToDouble(value);
                RaisePropertyChanged(() => CoZweiEmissionVermieden);
            }
        }

        public string AnzahlModuleProModulfeld
        {
            get
            {
                // This property has no setter and raises no change of its own. It is refreshed by
                // the RaisePropertyChanged(string.Empty) call at the end of SetModel.
                return m_AnzahlModuleProModulFeld;
            }
        }
        /// <summary>
        /// Computed from m_IsDeutschland on each read, so callers must raise the change
        /// notification after every update of the flag.
        /// </summary>
        public Visibility ErtragNurDeutschlandVisibility
        {
            get
            {
                if (!m_IsDeutschland)
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    return Visibility.Visible;
                }
            }
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            localization.TranslationManager.Instance.CurrentCulture = p_CultureInfo;
        }

        private void GeneratorChanged(Tuple<int, int, string, double, double> p_Params)
        {
            // The tuple is not read. The event only triggers a new yield calculation in the
            // project service, and the displayed totals are not refreshed here.
            m_DataService.CalculateErtrag();
        }

        private void OnLandChanged(string p_Land)
        {
            m_IsDeutschland = p_Land.Equals("10004");
            RaisePropertyChanged(() => ErtragNurDeutschlandVisibility);
        }

        private void EinstrahlungAngepasst(double p_EinstrahlungAnpassung)
        {
            // The Ertrag is marked for recalculation before SetModel runs, so the Ertrag lookup
            // inside SetModel happens after the flag is set.
            m_OberflaecheService.SetErtragNeuBerechnen(true);
            SetModel(m_OberflaecheService.GetOptimaleKombination());
        }

        private void AktualisiereErgebnisProjektEvent(Data p_Data)
        {
            // A null Kombination is ignored here and the current totals stay.
            // AuslegungAbgeschlossen instead zeroes them on null.
            if (p_Data == null)
            {
                return;
            }
            SetModel(p_Data);
        }

        private void SetModel(Data p_Kombination)
        {
            if (p_Kombination == null)
            {
                // All nine totals are reset to 0, but m_AnzahlModuleProModulFeld is left
                // unchanged.
                m_Model.UmsatzGesamt = 0;
                m_Model.ScheinleistungGesamt = 0;
                m_Model.PvLeistungGesamt = 0;
                m_Model.PerformanceRatioGesamt = 0;
                m_Model.LeistungsverhaeltnisGesamt = 0;
                m_Model.ErtragSpezGesamt = 0;
                m_Model.ErtragGesamt = 0;
                m_Model.CoZweiEmissionVermieden = 0;
                m_Model.AcLeistungGesamt = 0;
                // An empty property name tells bindings that every property changed, so every
                // getter is read again.
                RaisePropertyChanged(string.Empty);
            }
            else
            {
                // Math.Abs keeps AC power non-negative even for a negative CosPhi. For example,
                // 10000 W apparent power with CosPhi -0.95 gives 9500 W, shown as "9.50".
                double cosPhi = Math.Abs(m_VerwaltungsService.LadeGeneratorStandort().CosPhi);

                // getGesamtPVLeistung_W is called with true here but with false for the specific
                // yield further down, so the two can differ.
                m_Model.PvLeistungGesamt = p_Kombination.getGesamtPVLeistung_W(true);
                m_Model.ScheinleistungGesamt = p_Kombination.getGesamtACNennLeistung_W(false);
                m_Model.AcLeistungGesamt = p_Kombination.getGesamtACNennLeistung_W(false) * cosPhi;
                m_Model.LeistungsverhaeltnisGesamt = p_Kombination.getLeistungsverhaeltnis_prozent(true, true, cosPhi);
                // Joins the module counts of internal connections 1, 2 and 3 with slashes, for
                // example "12/10/0".
                m_AnzahlModuleProModulFeld = p_Kombination.getAnzahlPVModuleAnInternerVerschaltung(1) + "/" +
                                             p_Kombination.getAnzahlPVModuleAnInternerVerschaltung(2) + "/" +
                                             p_Kombination.getAnzahlPVModuleAnInternerVerschaltung(3);
                // A stored Ertrag is reused when one exists; otherwise a new one is calculated.
                IAntwortObjekt<IErtrag> ertrag = m_OberflaecheService.HasErtrag()
                    ? m_OberflaecheService.GetErtag()
                    : m_OberflaecheService.CalcErtrag();

                // When the Ertrag is not successful, the yield, revenue, CO2 and ratio fields keep
                // their previous values, while the power fields above already hold the new
                // Kombination.
                if (ertrag.Erfolgreich)
                {
                    m_Model.ErtragGesamt = ertrag.Daten.Gesamtertrag;
                    double pvLeistung = p_Kombination.getGesamtPVLeistung_W(false);
                    // Without this check a zero PV power would turn the double division into
                    // Infinity or NaN.
                    if (pvLeistung != 0)
                    {
                        // Scales the yield to one kilowatt of PV power. For example, a
                        // Gesamtertrag of 9000 with 10000 W gives 9000 / 10000 * 1000 = 900.
                        m_Model.ErtragSpezGesamt = ertrag.Daten.Gesamtertrag / pvLeistung * 1000;
                    }
                    else
                    {
                        m_Model.ErtragSpezGesamt = 0;
                    }
                    m_Model.UmsatzGesamt = ertrag.Daten.Gesamtumsatz;
                    m_Model .CoZweiEmissionVermieden = ertrag.Daten.CO2Vermieden;
                    // Converts the ratio from a fraction to percent, so 0.82 becomes 82.
                    m_Model.PerformanceRatioGesamt = ertrag.Daten.PerformanceRatio * 100;
                }
                RaisePropertyChanged(string.Empty);
            }
        }

        private void AuslegungAbgeschlossen(DataList p_Obj)
        {
            if (p_Obj == null)
            {
                SetModel(null);
                return;
            }
            // The Ertrag oberflaeche service picks the optimal Kombination from the finished list,
            // and SetModel shows it.
            SetModel(m_OberflaecheService.GetOptimaleKombination(p_Obj));
        }
    }
}
