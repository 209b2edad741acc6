/*
 * Edits one PV module record in the module management region. OnNavigatedTo fetches the model
 * being edited from the overview data service and selects its cell type in a list loaded from the
 * generator service at construction. Each field is exposed as a string that is parsed and
 * formatted with the current UI culture. A setter that changes a value raises change notifications
 * for its field and for any percent coefficient derived from it. CanExecuteOk writes derived
 * values and the chosen cell type into the model and lets the data service validate it, and OK and
 * Cancel both report back to the service, drop the model and navigate to the overview view.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.ViewModel;
using omron.common;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.validation;

namespace omron.verwaltung.viewmodels
{
    /// <summary>
    /// Bearbeitet ein eigenes PV-Modul
    /// </summary>
    internal class PvModulBearbeitenVm: NotificationObject, IPvModulBearbeitenVm  
    {
        /// <summary>
        /// regionmanager
        /// </summary>
        private readonly IRegionManager m_RegionManager;
        /// <summary>
        /// datenmodell
        /// </summary>
        private readonly IPvModulUebersichtService m_DataService;
        /// <summary>
        /// generatorservice
        /// </summary>
        private readonly IGeneratorService m_GeneratorService;
        /// <summary>
        /// eventaggregator
        /// </summary>
        private readonly IEventAggregator m_EventAggregator;
        /// <summary>
        /// ok-Button
        /// </summary>
        private ICommand m_OkCommand;
        /// <summary>
        /// abbrechen-Button
        /// </summary>
        private ICommand m_AbbrechenCommand;
        /// <summary>
        /// Model
        /// </summary>
        private IPvModulM m_Model;
        /// <summary>
        /// Liste Zelltypen
        /// </summary>
        private ICollectionView m_ZelltypenListe;
        /// <summary>
        /// zelltypen
        /// </summary>
        private List<IZelltypVm> m_Zelltypen;

        #region Anzeige
        /// <summary>
        /// Command zum Ok drücken
        /// </summary>
        public ICommand OkCommand
        {
            get { return m_OkCommand; }
            private set
            {
                m_OkCommand = value;
                // Each command is assigned once in InitCommands; the notification lets bindings
                // pick up the new instance.
                RaisePropertyChanged(() => OkCommand);
            }
        }
        /// <summary>
        /// command Abbrechen
        /// </summary>
        public ICommand AbbrechenCommand
        {
            get { return m_AbbrechenCommand; }
            private set
            {
                m_AbbrechenCommand = value;
                RaisePropertyChanged(() => AbbrechenCommand);
            }
        }

        /// <summary>
        /// Zelltypenliste
        /// </summary>
        public ICollectionView ZelltypenListe
        {
            get { return m_ZelltypenListe; }
            private set
            {
                // The view is assigned once in initFields, and the same instance is later used by
                // OnNavigatedTo for MoveCurrentTo and by CanExecuteOk for CurrentItem.
                m_ZelltypenListe = value;
                RaisePropertyChanged(() => ZelltypenListe);
            }
        }

        /// <summary>
        /// artikelnummer - dynamisch
        /// </summary>
        public String ArtNr
        {
            get
            {
                // Without a loaded model the field shows an empty string; otherwise the value is
                // formatted with the UI culture's number format.
                if (m_Model != null)
                    return m_Model.ArtNr.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                // Setters use m_Model without a null check, so they rely on OnNavigatedTo having
                // loaded a model first. An unchanged value returns early and raises no
                // notification, and the other setters follow the same pattern.
                if (String.Equals(m_Model.ArtNr, value)) return;
                m_Model.ArtNr = value;
                RaisePropertyChanged(() => ArtNr);
            }
        }

        /// <summary>
        /// Hersteller
        /// </summary>
        [RequiredString]
        public String Hersteller
        {
            get
            {
                // A missing model and a null Hersteller both show as an empty string, so the view
                // never receives null.
                if (m_Model != null && m_Model.Hersteller != null)
                    return m_Model.Hersteller;
                return String.Empty;
            }
            set
            {
                if (String.Equals(m_Model.Hersteller, value)) return;
                m_Model.Hersteller = value;
                RaisePropertyChanged(() => Hersteller);
            }
        }

        /// <summary>
        /// Typ
        /// </summary>
        [RequiredString]
        public String Name
        {
            get
            {
                if (m_Model != null && m_Model.Name != null)
                    return m_Model.Name;
                return String.Empty;
            }
            set
            {
                if (String.Equals(m_Model.Name, value)) return;
                m_Model.Name = value;
                RaisePropertyChanged(() => Name);
            }
        }
        /// <summary>
        /// Leistung (W)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String MppLeistungW
        {
            get
            {
                // The value is shown when it is at least Double.Epsilon, or when it is not >= 0
                // (negative or NaN). Only values from 0 up to just below Epsilon show empty.
                // Example: 0 gives an empty field, 250 gives "250" with no fixed decimals, and -5
                // gives "-5".
                if (m_Model != null && (!(m_Model.MppLeistungW < Double.Epsilon) || !(m_Model.MppLeistungW >= 0)))
                    return m_Model.MppLeistungW.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                // Parses with the UI culture like the other fields. Text that does not parse,
                // including an empty field, is ignored and the model keeps its old value.
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                // The comparison is an exact double comparison, so any parsed difference, however
                // small, is written and notified.
                if (m_Model.MppLeistungW == wert) return;
                m_Model.MppLeistungW = wert;
                RaisePropertyChanged(() => MppLeistungW);
            }
        }
        /// <summary>
        /// Nennspannung (Vmpp)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String MppSpannungV
        {
            get
            {
                // This check is on the signed value, so zero and negative voltages both display
                // empty. F2 rounds the display to two decimals: a stored 30.456 shows as 30.46 in
                // en-US and as 30,46 in de-DE.
                if (m_Model != null && !(m_Model.MppSpannungStcV < Double.Epsilon))
                    return m_Model.MppSpannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                // NumberStyles.Number accepts a sign, group separators and the UI culture's
                // decimal separator, but no exponent. Input such as "1e3" therefore fails to parse
                // and is ignored.
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.MppSpannungStcV != wert)
                {
                    m_Model.MppSpannungStcV = wert;
                    RaisePropertyChanged(() => MppSpannungV);
                }
            }
        }

        /// <summary>
        /// Nennstrom (Impp)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String MppStromA
        {
            get
            {
                // This uses the same rule as MppSpannungV: two decimals, and anything below
                // Epsilon, including a negative current, shows empty.
                if (m_Model != null && !(m_Model.MppStromStcA < Double.Epsilon))
                    return m_Model.MppStromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.MppStromStcA != wert)
                {
                    m_Model.MppStromStcA = wert;
                    RaisePropertyChanged(() => MppStromA);
                }
            }
        }

        /// <summary>
        /// Höhe (mm)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String Hoehe
        {
            get
            {
                // Dimensions use F0, so a stored 1640.6 shows as 1641. The model keeps the
                // unrounded value unless the displayed text is written back through the setter.
                if (m_Model != null && !(m_Model.Hoehe < Double.Epsilon))
                    return m_Model.Hoehe.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                // Group separators are allowed by the number style, so in de-DE the text "1.640"
                // parses as 1640, not as 1.64.
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.Hoehe != wert)
                {
                    m_Model.Hoehe = wert;
                    RaisePropertyChanged(() => Hoehe);
                }
            }
        }

        /// <summary>
        /// Breite (mm)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String Breite
        {
            get
            {
                if (m_Model != null && !(m_Model.Breite < Double.Epsilon))
                    return m_Model.Breite.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.Breite != wert)
                {
                    m_Model.Breite = wert;
                    RaisePropertyChanged(() => Breite);
                }
            }
        }

        /// <summary>
        /// Tiefe (mm)
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String Tiefe
        {
            get
            {
                if (m_Model != null && !(m_Model.Tiefe < Double.Epsilon))
                    return m_Model.Tiefe.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.Tiefe != wert)
                {
                    m_Model.Tiefe = wert;
                    RaisePropertyChanged(() => Tiefe);
                }
            }
        }

        /// <summary>
        /// Leerlaufspannung (Voc) [V]
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String LeerlaufspannungStcV
        {
            get
            {
                if (m_Model != null && !(m_Model.LeerlaufspannungStcV < Double.Epsilon))
                    return m_Model.LeerlaufspannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.LeerlaufspannungStcV != wert)
                {
                    // Voc is the divisor of TkLeerlaufspannungProzentProK, so both voltage
                    // coefficient fields are re-raised with it. With -120 mV/K, changing Voc from
                    // 40 to 50 moves the percent value from -0.3000 to -0.2400.
                    m_Model.LeerlaufspannungStcV = wert;
                    RaisePropertyChanged(() => LeerlaufspannungStcV);
                    RaisePropertyChanged(() => TkLeerlaufspannungMvProK);
                    RaisePropertyChanged(() => TkLeerlaufspannungProzentProK);
                }
            }
        }

        /// <summary>
        /// Kurzschlussstrom (Isc) [A]
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String KurzschlussstromStcA
        {
            get
            {
                if (m_Model != null && !(m_Model.KurzschlussstromStcA < Double.Epsilon))
                    return m_Model.KurzschlussstromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.KurzschlussstromStcA != wert)
                {
                    m_Model.KurzschlussstromStcA = wert;
                    // Isc is the divisor of TkKurzschlussstromProzentProK, so the current
                    // coefficient pair is refreshed together with this field.
                    RaisePropertyChanged(() => KurzschlussstromStcA);
                    RaisePropertyChanged(() => TkKurzschlussstromMaProK);
                    RaisePropertyChanged(() => TkKurzschlussstromProzentProK);
                }
            }
        }

        /// <summary>
        /// Kurzschlussstrom (Isc_initial) [A]
        /// </summary>
        public String KurzschlussstromStcInitialA
        {
            get
            {
                // The initial values carry no LimitedNumber attribute, but display still hides
                // anything below Double.Epsilon.
                if (m_Model != null && !(m_Model.KurzschlussstromStcInitialA < Double.Epsilon))
                    return m_Model.KurzschlussstromStcInitialA.ToString("F2",Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.KurzschlussstromStcInitialA != wert)
                {
                    m_Model.KurzschlussstromStcInitialA = wert;
                    // This refreshes the initial current coefficients, whose percent form is
                    // computed from this initial Isc and not from the STC value.
                    RaisePropertyChanged(() => KurzschlussstromStcInitialA);
                    RaisePropertyChanged(() => TkKurzschlussstromInitialMaProK);
                    RaisePropertyChanged(() => TkKurzschlussstromInitialProzentProK);
                }
            }
        }

        /// <summary>
        /// Leerlaufspannung (Voc_initial) [V]
        /// </summary>
        public String LeerlaufspannungInititalV
        {
            get
            {
                if (m_Model != null && !(m_Model.LeerlaufspannungInititalV < Double.Epsilon))
                    return m_Model.LeerlaufspannungInititalV.ToString("F2",Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.LeerlaufspannungInititalV != wert)
                {
                    m_Model.LeerlaufspannungInititalV = wert;
                    // This refreshes the initial voltage coefficients, whose percent form divides
                    // by this initial Voc.
                    RaisePropertyChanged(() => LeerlaufspannungInititalV);
                    RaisePropertyChanged(() => TkLeerlaufspannungInitialMvProK);
                    RaisePropertyChanged(() => TkLeerlaufspannungInitialProzentProK);
                }
            }
        }

        /// <summary>
        /// Spannung am MPP (Vmpp_initial)[V]
        /// </summary>
        public String MppSpannungStcInitialV
        {
            get
            {
                if (m_Model != null && !(m_Model.MppSpannungStcInitialV < Double.Epsilon))
                    return m_Model.MppSpannungStcInitialV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                // The initial MPP values have no dependent percent field, so only the field itself
                // is notified.
                if (m_Model.MppSpannungStcInitialV != wert)
                {
                    m_Model.MppSpannungStcInitialV = wert;
                    RaisePropertyChanged(() => MppSpannungStcInitialV);
                }
            }
        }

        /// <summary>
        /// Strom am MPP (Impp_initial)[A]
        /// </summary>
        public String MppStromStcInitialA
        {
            get
            {
                if (m_Model != null && !(m_Model.MppStromStcInitialA < Double.Epsilon))
                    return m_Model.MppStromStcInitialA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.MppStromStcInitialA != wert)
                {
                    m_Model.MppStromStcInitialA = wert;
                    RaisePropertyChanged(() => MppStromStcInitialA);
                }
            }
        }

        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstromes am MPP initial [mA/K]
        /// </summary>
        public String TkKurzschlussstromInitialMaProK
        {
            get
            {
                // Coefficients are tested by absolute value, so a negative coefficient is
                // displayed while exactly zero shows empty. F4 keeps four decimals.
                if (m_Model != null &&
                    !(Math.Abs(m_Model.TkKurzschlussstromInitialMaProK) < Double.Epsilon))
                    return m_Model.TkKurzschlussstromInitialMaProK.ToString("F4",
                                                                            Thread.CurrentThread.CurrentUICulture
                                                                                  .NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.TkKurzschlussstromInitialMaProK != wert)
                {
                    m_Model.TkKurzschlussstromInitialMaProK = wert;
                    RaisePropertyChanged(() => TkKurzschlussstromInitialMaProK);
                    // The percent field reads this coefficient directly, so it is re-raised to
                    // recompute from the new value.
                    RaisePropertyChanged(() => TkKurzschlussstromInitialProzentProK);
                }
            }
        }

        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstromes am MPP initial mit prozentualen Anteil[% / K]
        /// </summary>
        public String TkKurzschlussstromInitialProzentProK
        {
            get
            {
                // The field is empty when either the initial Isc or its coefficient is zero, which
                // keeps the division below from running on a zero divisor.
                if (m_Model == null || Math.Abs(m_Model.KurzschlussstromStcInitialA) < Double.Epsilon ||
                    Math.Abs(m_Model.TkKurzschlussstromInitialMaProK) < Double.Epsilon)
                    return string.Empty;
                // Percent per kelvin is the mA/K value divided by the current in A, then divided
                // by 10. Example: 5 mA/K at 10 A gives 5 / 10 / 10 = 0.0500.
                return (m_Model.TkKurzschlussstromInitialMaProK / m_Model.KurzschlussstromStcInitialA / 10).ToString("F4",
                                                                        Thread.CurrentThread.CurrentUICulture
                                                                              .NumberFormat);
            }
            set {
                // Without a model, or with an initial Isc of exactly zero, the input cannot be
                // converted back and is dropped.
                if (m_Model == null || m_Model.KurzschlussstromStcInitialA == 0)
                    return;
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                // This is the inverse of the getter: 0.05 %/K at 10 A gives 0.05 * 10 * 10 = 5
                // mA/K.
                double ergebnis = wert*m_Model.KurzschlussstromStcInitialA*10;
                // Writing through the mA/K property reuses its parsing, change check and
                // notifications, and those notifications also refresh this percent field. The F4
                // round trip stores the mA/K value rounded to four decimals.
                TkKurzschlussstromInitialMaProK = ergebnis.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
        }

        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstromes [mA/K]
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String TkKurzschlussstromMaProK
        {
            get
            {
                if (m_Model != null &&
                    !(Math.Abs(m_Model.TkKurzschlussstromMaProK) < Double.Epsilon))
                    return m_Model.TkKurzschlussstromMaProK.ToString("F4",
                                                                     Thread.CurrentThread.CurrentUICulture
                                                                           .NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.TkKurzschlussstromMaProK != wert)
                {
                    m_Model.TkKurzschlussstromMaProK = wert;
                    RaisePropertyChanged(() => TkKurzschlussstromMaProK);
                    RaisePropertyChanged(() => TkKurzschlussstromProzentProK);
                }
            }
        }

        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstromes mit prozentualen Anteil[% / K]
        /// </summary>
        public String TkKurzschlussstromProzentProK
        {
            get
            {
                // This mirrors the initial variant but divides by the STC short circuit current.
                if (m_Model == null || Math.Abs(m_Model.KurzschlussstromStcA) < Double.Epsilon ||
                    Math.Abs(m_Model.TkKurzschlussstromMaProK) < Double.Epsilon)
                    return string.Empty;
                return (m_Model.TkKurzschlussstromMaProK / m_Model.KurzschlussstromStcA / 10).ToString("F4",
                                                                     Thread.CurrentThread.CurrentUICulture
                                                                           .NumberFormat);
            }
            set
            {
                if (m_Model == null || m_Model.KurzschlussstromStcA == 0)
                    return;
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                // Example with the STC Isc of 8 A: 0.06 %/K * 8 * 10 = 4.8 mA/K, which goes
                // through TkKurzschlussstromMaProK.
                double ergebnis = wert * m_Model.KurzschlussstromStcA * 10;
                TkKurzschlussstromMaProK = ergebnis.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
        }

        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung am MPP initial [mV/K]
        /// </summary>
        public String TkLeerlaufspannungInitialMvProK
        {
            get
            {
                if (m_Model != null &&
                    !(Math.Abs(m_Model.TkLeerlaufspannungInitialMvProK) < Double.Epsilon))
                    return m_Model.TkLeerlaufspannungInitialMvProK.ToString("F4",
                                                                            Thread.CurrentThread.CurrentUICulture
                                                                                  .NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.TkLeerlaufspannungInitialMvProK != wert)
                {
                    m_Model.TkLeerlaufspannungInitialMvProK = wert;
                    RaisePropertyChanged(() => TkLeerlaufspannungInitialMvProK);
                    RaisePropertyChanged(() => TkLeerlaufspannungInitialProzentProK);
                }
            }
        }

        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung am MPP initial [% / K]
        /// </summary>
        public String TkLeerlaufspannungInitialProzentProK
        {
            get
            {
                // The same zero guard applies, here on the initial Voc and its coefficient.
                if (m_Model == null || Math.Abs(m_Model.LeerlaufspannungInititalV) < Double.Epsilon ||
                    Math.Abs(m_Model.TkLeerlaufspannungInitialMvProK) < Double.Epsilon)
                    return string.Empty;
                // The mV/K to %/K scaling matches the current case. Example: -130 mV/K at 43.5 V
                // gives -130 / 43.5 / 10 = -0.29885, shown as -0.2989.
                return (m_Model.TkLeerlaufspannungInitialMvProK / m_Model.LeerlaufspannungInititalV / 10).ToString("F4",
                                                                        Thread.CurrentThread.CurrentUICulture
                                                                              .NumberFormat);
            }
            set
            {
                // With no model or an initial Voc of exactly zero, the percent input is ignored.
                if (m_Model == null || m_Model.LeerlaufspannungInititalV == 0)
                    return;
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                double ergebnis = wert * m_Model.LeerlaufspannungInititalV * 10;
                TkLeerlaufspannungInitialMvProK = ergebnis.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
        }

        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung [mV/K]
        /// </summary>
        [LimitedNumber(MaxValue = 0)]
        public String TkLeerlaufspannungMvProK
        {
            // This property carries MaxValue = 0, whereas the other limited fields carry MinValue
            // = 0. The getter still shows any nonzero value, positive or negative.
            get
            {
                if (m_Model != null &&
                    !(Math.Abs(m_Model.TkLeerlaufspannungMvProK) < Double.Epsilon))
                    return m_Model.TkLeerlaufspannungMvProK.ToString("F4",
                                                                     Thread.CurrentThread.CurrentUICulture
                                                                           .NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.TkLeerlaufspannungMvProK != wert)
                {
                    m_Model.TkLeerlaufspannungMvProK = wert;
                    RaisePropertyChanged(() => TkLeerlaufspannungMvProK);
                    // Only the percent field depends on this coefficient, so it is raised next to
                    // the field itself.
                    RaisePropertyChanged(() => TkLeerlaufspannungProzentProK);
                }
            }
        }

        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung [% / K]
        /// </summary>
        public String TkLeerlaufspannungProzentProK
        {
            get
            {
                if (m_Model == null || Math.Abs(m_Model.LeerlaufspannungStcV) < Double.Epsilon ||
                    Math.Abs(m_Model.TkLeerlaufspannungMvProK) < Double.Epsilon)
                    return string.Empty;
                return (m_Model.TkLeerlaufspannungMvProK / m_Model.LeerlaufspannungStcV / 10).ToString("F4",
                                                                     Thread.CurrentThread.CurrentUICulture
                                                                           .NumberFormat);
            }
            set
            {
                // The percent input is ignored without a model or with an STC Voc of exactly zero,
                // because no mV/K value can be derived.
                if (m_Model == null || m_Model.LeerlaufspannungStcV == 0)
                    return;
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                // Example: -0.3 %/K at 40 V gives -0.3 * 40 * 10 = -120 mV/K.
                double ergebnis = wert * m_Model.LeerlaufspannungStcV * 10;
                TkLeerlaufspannungMvProK = ergebnis.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
        }

        /// <summary>
        /// Maximale Systemspannung [V]
        /// </summary>
        [LimitedNumber(MinValue = 0)]
        public String MaxSystemspannungV
        {
            get
            {
                // The system voltage is shown without decimals, and values below Epsilon show
                // empty.
                if (m_Model != null && !(m_Model.MaxSystemspannungV < Double.Epsilon))
                    return m_Model.MaxSystemspannungV.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double wert;
                if (!Double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out wert)) return;
                if (m_Model.MaxSystemspannungV != wert)
                {
                    m_Model.MaxSystemspannungV = wert;
                    RaisePropertyChanged(() => MaxSystemspannungV);
                }
            }
        }

        #endregion
        /// <summary>
        /// initialisiert Instanz von PvModulBearbeiten View Model
        /// </summary>
        /// <param name="p_RegionManager">RegionManager</param>
        /// <param name="p_DataService">Datenservice </param>
        /// <param name="p_EventAggregator">EventAggregator </param>
        /// <param name="p_GeneratorService">generatorservice</param>
        public PvModulBearbeitenVm(IRegionManager p_RegionManager,IPvModulUebersichtService p_DataService,IEventAggregator p_EventAggregator,IGeneratorService p_GeneratorService)
        {
            //Services übernehmen
            m_RegionManager = p_RegionManager;
            m_DataService = p_DataService;
            m_GeneratorService = p_GeneratorService;
            // The constructor only stores the services. The init steps that follow build the
            // commands, subscribe to language changes and load the cell types; the last step must
            // finish before any navigation, because OnNavigatedTo reads m_Zelltypen.
            m_EventAggregator = p_EventAggregator;
            
            //Command erstellen
            InitCommands();
            // Event abonnieren
            InitEvents();
            // Felder initialisieren
            initFields();
        }




        /// <summary>
        /// zelltypen laden
        /// </summary>
        private void initFields()
        {
            // The generator service reports success through Erfolgreich. On failure both the
            // lookup list and the view fall back to empty lists, so later code never meets a null
            // list and no cell type can be selected.
            var response = m_GeneratorService.GetZelltypen();
            if(response.Erfolgreich)
            {
                // m_Zelltypen serves the TextKey lookup in OnNavigatedTo and ZelltypenListe serves
                // the selection in the view; both are filled from response.Daten.
                m_Zelltypen = new List<IZelltypVm>(response.Daten);
                ZelltypenListe = new ListCollectionView(response.Daten.ToList());
            }
            else
            {
                m_Zelltypen = new List<IZelltypVm>();
                ZelltypenListe = new ListCollectionView(new List<IZelltypVm>());
            }

        }

        /// <summary>
        /// Initialisiert buuton commands
        /// </summary>
        private void InitCommands()
        {
            // CanExecuteOk runs every time the DelegateCommand's CanExecute is evaluated, and with
            // it the model updates it performs.
            OkCommand = new DelegateCommand(ExecuteOk, CanExecuteOk);
            AbbrechenCommand = new DelegateCommand(ExecuteAbbrechen, CanExecuteAbbrechen);
        }

        /// <summary>
        /// initialisiert handler
        /// </summary>
        private void InitEvents()
        {
            // Only language changes are subscribed. The handler ignores the passed culture,
            // because each getter reads the current UI culture itself.
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
        }

        /// <summary>
        /// überprüft commandstatus
        /// </summary>
        /// <returns>true, wenn command aktiver werden soll;sonst false</returns>
        private bool CanExecuteOk()
        {
            if(m_Model != null)
            {
                // Before validating, CanExecuteOk fills derived model fields: DcNennleistungW
                // copies the MPP power, and Wirkungsgrad is Vmpp times Impp over width times
                // height divided by 1000.
                m_Model.DcNennleistungW = m_Model.MppLeistungW;
                // Example: 30 V * 8 A = 240 and 1000 * 1600 / 1000 = 1600, so 240 / 1600 = 0.15.
                // With a zero width or height, the double division yields infinity or NaN and does
                // not throw.
                m_Model.Wirkungsgrad = (m_Model.MppSpannungStcV * m_Model.MppStromStcA) / ((m_Model.Breite * m_Model.Hoehe) / 1000d);
                // If the current list entry is an IZelltypVm, its TextKey is written into the
                // model; with no selection the model's Zelltyp is left unchanged.
                var zelltyp = ZelltypenListe.CurrentItem as IZelltypVm;
                if(zelltyp != null)
                    m_Model.Zelltyp = zelltyp.TextKey;
            }
            // Whether OK is enabled is decided entirely by the data service, which receives null
            // when no model is loaded.
            return m_DataService.UeberpruefeEigenesModul(m_Model);
        }

        /// <summary>
        /// speichert Datenmodell
        /// </summary>
        private void ExecuteOk()
        {
            // The edited model is passed back with true. Clearing m_Model afterwards makes each
            // getter show empty until the next OnNavigatedTo.
            m_DataService.SetBearbeitetesModel(m_Model,true);
            m_Model = null;
            // Navigation targets the overview view by name in the module management region; Cancel
            // uses the same target.
            m_RegionManager.RequestNavigate("ModulverwaltungMainRegion", "PvModulUebersichtV");
        }

        /// <summary>
        /// überprüft commandstatus
        /// </summary>
        /// <returns>true, wenn command aktiver werden soll;sonst false</returns>
        private bool CanExecuteAbbrechen()
        {
            return true;
        }

        /// <summary>
        /// verwirft Änderungen und kehrt zur Übersicht zurück
        /// </summary>
        private void ExecuteAbbrechen()
        {
            // Cancel passes null and false instead of the model. The setters have already written
            // into the object obtained from GetBearbeitetesModel, and what the false flag means
            // for it is left to the service.
            m_DataService.SetBearbeitetesModel(null,false);
            m_Model = null;
            m_RegionManager.RequestNavigate("ModulverwaltungMainRegion", "PvModulUebersichtV");
        }

        /// <summary>
        /// lädt nach Sprachwechsel wert in richtigen lang
        /// </summary>
        /// <param name="p_CultureInfo">übergebene formatprovider</param>
        private void OnSpracheChanged(CultureInfo p_CultureInfo)
        {
            // An empty property name signals that all properties changed, so bindings re-read
            // every field and format it with the new UI culture.
            RaisePropertyChanged(string.Empty);
        }

        /// <summary>
        /// wird gecallt um zu überprüfen,ob diese ansicht der gesuchte navigationprovider ist
        /// </summary>
        /// <param name="navigationContext">navigationcontext</param>
        /// <returns>true, wenn is NavigationTarget;false sonst</returns>
        public bool IsNavigationTarget(NavigationContext navigationContext)
        {
            // Returning true makes Prism reuse this instance for every navigation to its view
            // instead of creating a new one.
            return true;
        }

        /// <summary>
        /// wird gecallt, wenn von dieser ansicht wegnavigiert wird
        /// </summary>
        /// <param name="navigationContext"> </param>
        public void OnNavigatedFrom(NavigationContext navigationContext)
        {
        }

        /// <summary>
        /// wird gecallt, wenn diese ansicht aufgerufen wird
        /// </summary>
        /// <param name="navigationContext"> </param>
        public void OnNavigatedTo(NavigationContext navigationContext)
        {
            // This loads the model to edit. The lookup below reads m_Model.Zelltyp directly, so
            // the service must return a model here.
            m_Model = m_DataService.GetBearbeitetesModel();
            // SingleOrDefault returns null when no cell type has that TextKey and throws when more
            // than one has it. With no match, the view keeps its previous selection.
            var zelltyp = m_Zelltypen.SingleOrDefault(z => z.TextKey.Equals(m_Model.Zelltyp));
            if (zelltyp != null)
                ZelltypenListe.MoveCurrentTo(zelltyp);
            // All bindings are refreshed at once, because every field now reads a different model.
            RaisePropertyChanged(string.Empty);
        }
    }
}
