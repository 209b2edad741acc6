/*
 * Wraps a category model resolved from the Unity container and exposes its id and its per-language
 * names. Name picks the text for the current UI culture. The SpracheChangedEvent subscription
 * raises a change for all properties, so bound views re-read Name after a language switch.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.Events;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.verwaltung.viewmodels
{
   public class KategorieVm : NotificationObject, IKategorieVm
   {
      #region Fields (3) 

      private readonly IUnityContainer m_UnityContainer;
      private readonly IEventAggregator m_EventAggregator;
      private IKategorieM m_Model;

      #endregion Fields 

      #region Properties (4) 

      public string Id
      {
         get
         {
            if (m_Model != null)
            {
               return m_Model.Id;
            }
            return string.Empty;
         }
         set
         {
            m_Model.Id = value;
         }
      }

      public string Name
      {
         get
         {
            // Name falls back in order: the current UI culture's tag, then en-GB, then the first
            // entry the dictionary enumerates. With UI culture fr-FR and names for de-DE and
            // en-GB, it returns the en-GB text; with only a de-DE name, it returns that.
            if (m_Model == null || m_Model.Names == null || m_Model.Names.Count == 0)
            {
               return string.Empty;
            }
            if (m_Model.Names.ContainsKey(Thread.CurrentThread.CurrentUICulture.IetfLanguageTag))
            {
               return m_Model.Names[Thread.CurrentThread.CurrentUICulture.IetfLanguageTag];
            }
            CultureInfo l_Default = new CultureInfo("en-GB");
            if (m_Model.Names.ContainsKey(l_Default.IetfLanguageTag))
            {
               return m_Model.Names[l_Default.IetfLanguageTag];
            }
            return m_Model.Names.First().Value;
         }
      }

      public IDictionary<string, string> Names
      {
         get
         {
            if (m_Model != null)
            {
               return m_Model.Names;
            }
            // Without a model, Names returns null, whereas Id and Name return an empty string.
            return null;
         }
         set
         {
            m_Model.Names = value;
            RaisePropertyChanged(() => Names);
         }
      }

      #endregion Properties 

      #region Constructors (2) 

      public KategorieVm(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator)
      {
         m_UnityContainer = p_UnityContainer;
         m_EventAggregator = p_EventAggregator;
         m_Model = m_UnityContainer.Resolve<IKategorieM>();
         m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
      }

      #endregion Constructors 

      #region Eventhandling (1) 

      private void SpracheChanged(CultureInfo p_CultureInfo)
      {
         // An empty property name tells WPF bindings that every property changed, so Name is
         // evaluated again for the new culture.
         RaisePropertyChanged(string.Empty);
      }

      #endregion Eventhandling 
   }
}
