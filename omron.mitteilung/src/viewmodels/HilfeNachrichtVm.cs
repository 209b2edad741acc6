/*
 * Describes one line of help text for a view: a resource key plus its font, alignment, decoration,
 * wrapping, margin and colour settings. Text is not stored but looked up from the resource manager
 * with TextKey each time it is read. For that reason, changing the key or the manager, or a
 * language change event, raises a notification for Text so bindings fetch the string again.
 */
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.viewmodels;
using omron.mitteilung.localization;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.Windows;
using System.Windows.Media;

namespace omron.mitteilung.viewmodels
{
    public class HilfeNachrichtVm : NotificationObject, IHilfeNachrichtVm
    {
        #region Backingfields

        private readonly IEventAggregator m_EventAggregator = null;
        
        /// <summary>
        /// This defaults to the module's own resources, and callers can swap in another manager to
        /// resolve keys from elsewhere.
        /// </summary>
        private ResourceManager m_ResourceManager = Resources.ResourceManager;

        private string m_TextKey = null;

        /// <summary>
        /// The default size is 12, matching the spacer line's default, so lines of both kinds line
        /// up.
        /// </summary>
        private double m_FontSize = 12;

        private FontWeight m_FontWeight = FontWeights.Normal;

        /// <summary>
        /// Left unset, so it starts at the enum's first value.
        /// </summary>
        private TextAlignment m_TextAlignment;

        /// <summary>
        /// This starts as null, which means no decoration is applied until one is set.
        /// </summary>
        private TextDecorationCollection m_TextDecoration;

        private TextWrapping m_TextWrapping = TextWrapping.NoWrap;

        private Thickness m_Margin = new Thickness(0);

        private Brush m_Foreground = Brushes.Black;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// TextKey
        /// </summary>
        public String TextKey
        {
            get
            {
                return m_TextKey;
            }
            set
            {
                m_TextKey = value;
                RaisePropertyChanged(() => this.TextKey);
                // Text is derived from TextKey, so both are announced or the displayed string
                // would stay stale.
                RaisePropertyChanged(() => this.Text);
            }
        }

        /// <summary>
        /// ResourceManager
        /// </summary>
        public ResourceManager ResourceManager
        {
            get
            {
                return m_ResourceManager;
            }
            set
            {
                m_ResourceManager = value;
                RaisePropertyChanged(() => this.ResourceManager);
                // A different manager can map the same key to other text, so Text is refreshed as
                // well.
                RaisePropertyChanged(() => this.Text);
            }
        }

        /// <summary>
        /// Text
        /// </summary>
        [SuppressMessage("StyleCop.CSharp.DocumentationRules", "SA1623:PropertySummaryDocumentationMustMatchAccessors", Justification = "Reviewed. Suppression is OK here.")]
        public String Text
        {
            get
            {
                // A null manager or an empty key gives an empty string. Otherwise GetString
                // resolves the key with the current UI culture, and a key missing from the
                // resources yields null.
                return m_ResourceManager != null && !String.IsNullOrEmpty(m_TextKey)
                    ? m_ResourceManager.GetString(m_TextKey)
                    : String.Empty;
            }
        }

        /// <summary>
        /// FontSize
        /// </summary>
        public double FontSize
        {
            get
            {
                return m_FontSize;
            }
            set
            {
                m_FontSize = value;
                RaisePropertyChanged(() => this.FontSize);
            }
        }

        /// <summary>
        /// FontWeight
        /// </summary>
        public FontWeight FontWeight
        {
            get { return m_FontWeight; }
            set
            {
                m_FontWeight = value;
                RaisePropertyChanged(() => this.FontWeight);
            }
        }

        /// <summary>
        /// TextAlignment.
        /// </summary>
        public TextAlignment TextAlignment
        {
            get
            {
                return m_TextAlignment;
            }
            set
            {
                m_TextAlignment = value;
                RaisePropertyChanged(() => this.TextAlignment);
            }
        }

        /// <summary>
        /// TextDecoration.
        /// </summary>
        public TextDecorationCollection TextDecoration
        {
            get
            {
                return m_TextDecoration;
            }
            set
            {
                m_TextDecoration = value;
                RaisePropertyChanged(() => this.TextDecoration);
            }
        }

        /// <summary>
        /// TextWrapping
        /// </summary>
        public TextWrapping TextWrapping
        {
            get
            {
                return m_TextWrapping;
            }
            set
            {
                m_TextWrapping = value;
                RaisePropertyChanged(() => this.TextWrapping);
            }
        }

        /// <summary>
        /// Margin
        /// </summary>
        public Thickness Margin
        {
            get
            {
                return m_Margin;
            }
            set
            {
                m_Margin = value;
                RaisePropertyChanged(() => this.Margin);
            }
        }

        /// <summary>
        /// Foreground
        /// </summary>
        public Brush Foreground
        {
            get { return m_Foreground; }
            set
            {
                m_Foreground = value;
                RaisePropertyChanged(() => this.Foreground);
            }
        }

        #endregion Properties

        #region Constructor

        /// <summary>
        /// Every instance subscribes to the language change so its looked-up text follows the new
        /// culture.
        /// </summary>
        public HilfeNachrichtVm(IEventAggregator p_EventAggregator)
        {
            // Backing Fields
            m_EventAggregator = p_EventAggregator;

            // Eventverdrahtung
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
        }

        #endregion Constructor

        #region Methoden

        #region Eventhandling

        /// <summary>
        /// Anzeigesprache ändern.
        /// </summary>
        /// <param name="p_CultureInfo">CultureInfo.</param>
        private void OnSpracheChanged(System.Globalization.CultureInfo p_CultureInfo)
        {
            // Only Text depends on the culture, so the styling properties need no refresh.
            RaisePropertyChanged(() => this.Text);
        }

        #endregion Eventhandling

        #endregion Methoden
    }
}
