/*
 * Presents one IPvModulM model as strings for data binding, taking the model from the Unity
 * container once at construction and keeping it for the view model's lifetime. Numeric getters
 * format with the thread's current UI culture, and setters parse back with the same culture. Units
 * are converted on the way: the efficiency is shown as a percentage and the three dimensions are
 * scaled by 1000. Zelltyp and Zellmaterial translate stored keys through the localization
 * resources. A language-change event and SetzeModel both raise a change notification for every
 * property, so bindings re-read all values after the culture or the model contents change.
 */
namespace omron.generator.viewmodels
{
    using System;
    using System.Globalization;
    using System.Linq.Expressions;
    using System.Threading;
    using Microsoft.Practices.Prism.Events;
    using Microsoft.Practices.Prism.ViewModel;
    using Microsoft.Practices.Unity;
    using contracts.events;
    using contracts.models;
    using contracts.viewmodels;
    using localization;

    public class PvModulVm : NotificationObject,
                             IPvModulVm
    {
        /// <summary>
        /// Always returns the instance resolved in the constructor, because the field is readonly
        /// and SetzeModel only overwrites its values.
        /// </summary>
        public IPvModulM GetModel()
        {
            return m_Model;
        }
        
        #region Public Properties

        /// <summary>
        /// Getters across this class return an empty string when the model is null. This setter
        /// writes and notifies only when an ordinal comparison finds new text, so assigning the
        /// same value raises no event.
        /// </summary>
        public string ArtNr
        {
            get
            {
                if (m_Model != null) return m_Model.ArtNr;
                return String.Empty;
            }
            set
            {
                if (string.Equals(m_Model.ArtNr, value) == false)
                {
                    m_Model.ArtNr = value;
                    RaisePropertyChanged(() => ArtNr);
                }
            }
        }

        public string Hersteller
        {
            get
            {
                if (m_Model != null) return m_Model.Hersteller;
                return String.Empty;
            }
            set
            {
                if (string.Equals(m_Model.Hersteller, value) == false)
                {
                    m_Model.Hersteller = value;
                    RaisePropertyChanged(() => Hersteller);
                }
            }
        }

        public string Name
        {
            get
            {
                if (m_Model != null) return m_Model.Name;
                return String.Empty;
            }
            set
            {
                if (string.Equals(m_Model.Name, value) == false)
                {
                    m_Model.Name = value;
                    RaisePropertyChanged(() => Name);
                }
            }
        }

        /// <summary>
        /// Shown without decimals by the F0 format, so 245.6 displays as 246. If parsing fails the
        /// model keeps its old value, but the notification is still raised; the bound control then
        /// re-reads the getter and replaces the rejected text with the stored value.
        /// </summary>
        public string DcNennleistungW
        {
            get
            {
                if (m_Model != null) return m_Model.DcNennleistungW.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                // NumberStyles.Number accepts surrounding whitespace, a leading or trailing sign,
                // a decimal separator and group separators, but no exponent. With a German
                // culture, "1.234,5" parses to 1234.5.
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.DcNennleistungW = l_Wert;
                }
                RaisePropertyChanged(() => DcNennleistungW);
            }
        }

        /// <summary>
        /// The model stores a fraction and the view shows a percentage. Under an English culture
        /// 0.1845 displays as 18.45, and entering 18.45 stores 0.1845 again.
        /// </summary>
        public string Wirkungsgrad
        {
            get
            {
                if (m_Model != null) return (m_Model.Wirkungsgrad * 100.0).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.Wirkungsgrad = l_Wert / 100.0;
                }
                RaisePropertyChanged(() => Wirkungsgrad);
            }
        }

        /// <summary>
        /// This property and LeerlaufspannungStcV follow the DcNennleistungW pattern with two
        /// decimals: failed input is discarded and the control is refreshed.
        /// </summary>
        public string KurzschlussstromStcA
        {
            get
            {
                if (m_Model != null) return m_Model.KurzschlussstromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.KurzschlussstromStcA = l_Wert;
                }
                RaisePropertyChanged(() => KurzschlussstromStcA);
            }
        }

        public string LeerlaufspannungStcV
        {
            get
            {
                if (m_Model != null) return m_Model.LeerlaufspannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.LeerlaufspannungStcV = l_Wert;
                }
                RaisePropertyChanged(() => LeerlaufspannungStcV);
            }
        }
        /// <summary>
        /// The stored value is a resource key, and the getter returns its text for the current UI
        /// culture, or null when no resource matches. The setter stores whatever it receives
        /// unchanged and notifies every time, so assigning a translated text would store that text
        /// as the key.
        /// </summary>
        public string Zelltyp
        {
            get
            {
                return Resources.ResourceManager.GetString(m_Model.Zelltyp, Thread.CurrentThread.CurrentUICulture);
            }
            set
            {
                m_Model.Zelltyp = value;
                RaisePropertyChanged(() => Zelltyp);
            }
        }

        /// <summary>
        /// Displays the model's Modultechnologie key through the same resource lookup as Zelltyp,
        /// under a different property name.
        /// </summary>
        public string Zellmaterial
        {
            get
            {
                return Resources.ResourceManager.GetString(m_Model.Modultechnologie, Thread.CurrentThread.CurrentUICulture);
            }
            set
            {
                m_Model.Modultechnologie = value;
                RaisePropertyChanged(() => Zellmaterial);
            }
        }

        /// <summary>
        /// The model value is multiplied by 1000 for display and rounded to whole numbers, so 1.65
        /// shows as 1650, and entering 1650 stores 1.65. Breite and Tiefe below use the same
        /// scaling.
        /// </summary>
        public string Hoehe
        {
            get
            {
                if (m_Model != null) return (m_Model.Hoehe * 1000.0).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.Hoehe = l_Wert / 1000.0;
                }
                RaisePropertyChanged(() => Hoehe);
            }
        }

        public string Breite
        {
            get
            {
                if (m_Model != null) return (m_Model.Breite * 1000.0).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.Breite = l_Wert / 1000.0;
                }
                RaisePropertyChanged(() => Breite);
            }
        }

        public string Tiefe
        {
            get
            {
                if (m_Model != null) return (m_Model.Tiefe * 1000.0).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.Tiefe = l_Wert / 1000.0;
                }
                RaisePropertyChanged(() => Tiefe);
            }
        }

        /// <summary>
        /// Unlike the setters above, nothing is raised when parsing fails, so the control keeps the
        /// rejected text while the model keeps its old value. A parsed value equal to the stored
        /// one also raises nothing.
        /// </summary>
        public string MppSpannungStcV
        {
            get
            {
                if (m_Model != null) return m_Model.MppSpannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    if (Math.Abs(m_Model.MppSpannungStcV - l_Wert) > 0.0)
                    {
                        m_Model.MppSpannungStcV = l_Wert;
                        RaisePropertyChanged(() => MppSpannungStcV);
                    }
                }
            }
        }

        /// <summary>
        /// Same change check and failure behaviour as MppSpannungStcV.
        /// </summary>
        public string MppStromStcA
        {
            get
            {
                if (m_Model != null) return m_Model.MppStromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    if (Math.Abs(m_Model.MppStromStcA - l_Wert) > 0.0)
                    {
                        m_Model.MppStromStcA = l_Wert;
                        RaisePropertyChanged(() => MppStromStcA);
                    }
                }
            }
        }

        /// <summary>
        /// Shown with four decimals. A successful parse always stores and notifies, even when the
        /// value is unchanged, while a failed parse leaves both the model and the control text as
        /// they are.
        /// </summary>
        public string TkLeerlaufspannungMvProK
        {
            get
            {
                if (m_Model != null) return m_Model.TkLeerlaufspannungMvProK.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Wert))
                {
                    m_Model.TkLeerlaufspannungMvProK = l_Wert;
                    RaisePropertyChanged(() => TkLeerlaufspannungMvProK);
                }
            }
        }

        public string TkKurzschlussstromMaProK
        {
            get
            {
                if (m_Model != null) return m_Model.TkKurzschlussstromMaProK.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat);
                return String.Empty;
            }
            set
            {
                double l_Wert;
                if (double.TryParse(value, NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat,
                                    out l_Wert))
                {
                    // Direct inequality gives the same result as the absolute-difference test used
                    // for the MPP values.
                    if (m_Model.TkKurzschlussstromMaProK != l_Wert)
                    {
                        m_Model.TkKurzschlussstromMaProK = l_Wert;
                        RaisePropertyChanged(() => TkKurzschlussstromMaProK);
                    }
                }
            }
        }
        #endregion

        #region Constructor
        public PvModulVm(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator)
        {
            m_UnityContainer = p_UnityContainer;
            m_EventAggregator = p_EventAggregator;

            // The model is resolved only here; later model switches go through SetzeModel, which
            // keeps this instance.
            m_Model = m_UnityContainer.Resolve<IPvModulM>();

            // Prism's default subscription runs the handler on the publishing thread and holds the
            // subscriber weakly.
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            // An empty property name tells WPF bindings that all properties changed, so every
            // getter re-formats its number or re-reads its resource text. The getters read the
            // thread's UI culture, not the argument.
            RaisePropertyChanged(string.Empty);
        }
        #endregion

        #region Privates Feld

        private readonly IUnityContainer m_UnityContainer;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IPvModulM m_Model;
        #endregion

        /// <summary>
        /// Setzt ein neues PvModulM ins Model. Wird benötigt, wenn die Hersteller gewechselt werden.
        /// </summary>
        /// <param name="p_PvModulM"></param>
        public void SetzeModel(IPvModulM p_PvModulM)
        {
            // Fields are copied into the existing instance so references from GetModel stay valid.
            m_Model.ArtNr = p_PvModulM.ArtNr;
            // The model fields are written directly, bypassing this view model's setters, so no
            // parsing, scaling or per-property notification happens during the copy.
            m_Model.Hersteller = p_PvModulM.Hersteller;
            m_Model.Name = p_PvModulM.Name;
            // Values without a bindable property here, such as MppLeistungW and the initial and
            // limit values below, are copied too, so the model matches the source completely.
            m_Model.MppLeistungW = p_PvModulM.MppLeistungW;
            m_Model.MppSpannungStcV = p_PvModulM.MppSpannungStcV;
            m_Model.MppStromStcA = p_PvModulM.MppStromStcA;
            m_Model.DcNennleistungW = p_PvModulM.DcNennleistungW;
            m_Model.Wirkungsgrad = p_PvModulM.Wirkungsgrad;
            m_Model.KurzschlussstromStcA = p_PvModulM.KurzschlussstromStcA;
            m_Model.LeerlaufspannungStcV = p_PvModulM.LeerlaufspannungStcV;
            m_Model.Zelltyp = p_PvModulM.Zelltyp;
            m_Model.Modultechnologie = p_PvModulM.Modultechnologie;
            m_Model.Hoehe = p_PvModulM.Hoehe;
            m_Model.Breite = p_PvModulM.Breite;
            m_Model.Tiefe = p_PvModulM.Tiefe;
            m_Model.TkLeerlaufspannungMvProK = p_PvModulM.TkLeerlaufspannungMvProK;
            m_Model.TkKurzschlussstromMaProK = p_PvModulM.TkKurzschlussstromMaProK;
            m_Model.MppSpannungStcInitialV = p_PvModulM.MppSpannungStcInitialV;
            m_Model.MppStromStcInitialA = p_PvModulM.MppStromStcInitialA;
            m_Model.LeerlaufspannungInititalV = p_PvModulM.LeerlaufspannungInititalV;
            m_Model.KurzschlussstromStcInitialA = p_PvModulM.KurzschlussstromStcInitialA;
            m_Model.TkLeerlaufspannungInitialMvProK = p_PvModulM.TkLeerlaufspannungInitialMvProK;
            m_Model.TkKurzschlussstromInitialMaProK = p_PvModulM.TkKurzschlussstromInitialMaProK;
            m_Model.MaxSystemspannungV = p_PvModulM.MaxSystemspannungV;
            // One notification for all properties after the copy makes every binding re-read the
            // new values together.
            RaisePropertyChanged(string.Empty);
        }
    }
}
