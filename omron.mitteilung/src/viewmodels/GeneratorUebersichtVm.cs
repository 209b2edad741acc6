/*
 * Presents generator overview figures to the view as culture-formatted strings: module count,
 * module name, orientation and tilt. The values arrive through initModel or setAnzahl, which write
 * the fields directly, and the getters format them with the current UI culture. The private string
 * setters parse text back and quietly drop input they cannot parse.
 */
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.services;
using omron.contracts.viewmodels;
using System;
using System.Globalization;
using System.Threading;

namespace omron.mitteilung.viewmodels
{
    public class GeneratorUebersichtVm : NotificationObject, IGeneratorUebersichtVm
    {
        #region Backingfields

        private readonly IVerwaltungsService m_VerwaltungsService = null;

        private readonly IGeneratorService m_GeneratorService = null;

        /// <summary>
        /// Stored as a number but exposed as a string, so formatting and parsing both follow the
        /// current UI culture.
        /// </summary>
        private Int32 m_AnzahlModule = 0;

        private String m_ModulName = null;

        private Double m_Ausrichtung = 0;

        private Double m_Neigung = 0;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// AnzahlModule
        /// </summary>
        public String AnzahlModule
        {
            get
            {
                // "F0" gives a whole number with no decimals, for example 12 becomes "12" and 1500
                // becomes "1500", because F applies no group separators.
                return m_AnzahlModule.ToString("F0", System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
            private set
            {
                // Text such as "abc" or an empty string fails to parse, so the setter returns
                // without changing the value and without any notification.
                Int32 anzahl;

                // Einen Parse - Fehler ignorieren
                if (System.Int32.TryParse(value, System.Globalization.NumberStyles.Integer, System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat, out anzahl) == false)
                {
                    return;
                }

                // Notifies only on a real change, so setting "12" while the value is already 12
                // stays silent.
                if (m_AnzahlModule != anzahl)
                {
                    m_AnzahlModule = anzahl;
                    RaisePropertyChanged(() => this.AnzahlModule);
                }
            }
        }

        /// <summary>
        /// ModulName
        /// </summary>
        public String ModulName
        {
            get
            {
                return m_ModulName;
            }
            private set
            {
                m_ModulName = value;
                RaisePropertyChanged(() => this.ModulName);
            }
        }

        /// <summary>
        /// Ausrichtung
        /// </summary>
        public String Ausrichtung
        {
            get
            {
                // The double is shown rounded to a whole number, for example 12.6 appears as "13".
                return m_Ausrichtung.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
            private set
            {
                // NumberStyles.Integer accepts no decimal separator, so input such as "12.5" fails
                // to parse and is ignored even though the field is a Double.
                Double ausrichtung;

                // Einen Parse - Fehler ignorieren
                if (Double.TryParse(value, NumberStyles.Integer, Thread.CurrentThread.CurrentUICulture.NumberFormat, out ausrichtung) == false)
                {
                    return;
                }

                if (m_Ausrichtung != ausrichtung)
                {
                    m_Ausrichtung = ausrichtung;
                    RaisePropertyChanged(() => this.Ausrichtung);
                }
            }
        }

        /// <summary>
        /// Neigung
        /// </summary>
        public String Neigung
        {
            get
            {
                return m_Neigung.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
            }
            private set
            {
                // The same rule applies as for Ausrichtung: only whole-number text is accepted,
                // and anything else leaves the tilt unchanged.
                Double neigung;

                // Einen Parse - Fehler ignorieren
                if (Double.TryParse(value, NumberStyles.Integer, Thread.CurrentThread.CurrentUICulture.NumberFormat, out neigung) == false)
                {
                    return;
                }

                if (m_Neigung != neigung)
                {
                    m_Neigung = neigung;
                    RaisePropertyChanged(() => this.Neigung);
                }
            }
        }

        #endregion Properties

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="GeneratorUebersichtVm"/> class.
        /// </summary>
        /// <param name="p_VerwaltungsService">Der VerwaltungsService.</param>
        /// <param name="p_GeneratorService">Der GeneratorService.</param>
        public GeneratorUebersichtVm(IVerwaltungsService p_VerwaltungsService, IGeneratorService p_GeneratorService)
        {
            // Backingfields
            m_VerwaltungsService = p_VerwaltungsService;
            m_GeneratorService = p_GeneratorService;
        }

        #endregion Constructor

        #region Interface IGeneratorUebersichtVm

        /// <summary>
        /// Model initialisieren.
        /// </summary>
        /// <param name="p_Daten">Model - Daten.</param>
        public void initModel(Tuple<Int32, Int32, String, Double, Double> p_Daten)
        {
            // Tuple slots map as Item2 count, Item3 module name, Item4 Neigung and Item5
            // Ausrichtung. The fields are written directly, so the parsing and the change check in
            // the setters are skipped.
            m_AnzahlModule = p_Daten.Item2;
            m_ModulName = p_Daten.Item3;
            m_Neigung = p_Daten.Item4;
            m_Ausrichtung = p_Daten.Item5;

            // An empty property name tells WPF bindings that every property of this object may
            // have changed.
            RaisePropertyChanged(string.Empty);
        }

        /// <summary>
        /// Modulanzahl setzen.
        /// </summary>
        /// <param name="p_Anzahl">Modulanzahl.</param>
        public void setAnzahl(Int32 p_Anzahl)
        {
            // Unlike the string setter, this raises the notification even when the count is
            // unchanged.
            m_AnzahlModule = p_Anzahl;
            RaisePropertyChanged(() => this.AnzahlModule);
        }

        #endregion Interface IGeneratorUebersichtVm
    }
}
