using System.Globalization;
using System.Linq;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.viewmodels;
using omron.controls;

namespace omron.verwaltung.viewmodels
{
   /// <summary>
   /// Wrapper-ViewModel für ein CultureInfo-Objekt
   /// </summary>
   public class CultureInfoVm : NotificationObject, ICultureInfoVm
   {
      #region Fields (3) 

      private readonly IEventAggregator m_EventAggregator;
      private CultureInfo               m_Model;
      private bool                      m_Checked;

      #endregion Fields 

      #region Properties (4) 

      /// <summary>
      /// gibt den Wert zurück, der angibt ob diese cultures die ausgewählte Sprache ist oder legt ihn fest
      /// </summary>
      public bool Checked
      {
         get
         {
            return m_Checked;
         }
         // Only setting true switches the language; setting false just updates the check mark.
         set
         {
            m_Checked = value;
            if (m_Checked)
            {
               // The culture is set before publishing so subscribers reading CurrentUICulture
               // (e.g. category names) already see the new one. Only the current thread is
               // changed.
               System.Threading.Thread.CurrentThread.CurrentUICulture = m_Model;
               m_EventAggregator.GetEvent<SpracheChangedEvent>().Publish(m_Model);
               Numeric.ChangeCulture();
            }
            RaisePropertyChanged(() => Checked);
         }
      }

      /// <summary>
      /// gibt den nativen Namen der Cultures nach MSDN zurück
      /// </summary>
      public string NativeName
      {
         get
         {
            if (m_Model != null)
            {
               return m_Model.NativeName;
            }
            return string.Empty;
         }
      }

      /// <summary>
      /// gibt den tag der Cultures nach RFC 3066 zurück oder legt ihn fest
      /// </summary>
      public string IetfLanguageTag
      {
         get
         {
            if (m_Model != null)
            {
               return m_Model.IetfLanguageTag;
            }
            return string.Empty;
         }
         set
         {
            // Tags unknown to the system are ignored and the previous culture is kept.
            if (CultureInfo.GetCultures(CultureTypes.AllCultures).Any(ci => ci.IetfLanguageTag.Equals(value)))
            {
               m_Model = new CultureInfo(value);
               // An empty name reports every property as changed, so NativeName, Flag and the tag
               // refresh together.
               RaisePropertyChanged(string.Empty);
            }
         }
      }

      /// <summary>
      /// gibt den Pfad der dieser Sprache zugehörigen Flagge zurück
      /// </summary>
      public string Flag
      {
         get
         {
            // For the tag "de-DE" this gives ..\resources\de-DE.png; without a culture it is
            // ..\resources\.png.
            return string.Format(@"..\resources\{0}.png", IetfLanguageTag);
         }
      }

      #endregion Properties 

      #region Constructors (1) 

      public CultureInfoVm(IEventAggregator p_EventAggregator)
      {
         m_EventAggregator = p_EventAggregator;
      }

      #endregion Constructors 
   }
}
