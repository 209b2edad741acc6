/*
 * Presents the available languages as a collection view of culture view models and keeps the
 * thread's UI culture in step with the current item. Selecting an item sets the UI culture,
 * publishes SpracheChangedEvent and refreshes the Numeric culture. When the event comes from
 * elsewhere, the matching item is made current instead. The m_Publishing flag lets the view model
 * ignore the delivery of its own publication.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;

namespace omron.verwaltung.viewmodels
{
   /// <summary>
   /// ViewModel zur Darstellung einer Auswahl von Sprachflaggen
   /// </summary>
   public class FlaggenVm : NotificationObject, IFlaggenVm
   {
      #region Fields (3) 

      private readonly IMenueService   m_MenueService;
      private readonly IEventAggregator m_EventAggregator;
      private ICollectionView          m_CulturesView;
      private bool                     m_Publishing;

      #endregion Fields 

      #region Properties (1) 

      /// <summary>
      /// gibt die Collection der Sprachen als Collectionview zurück oder legt sie fest
      /// </summary>
      public ICollectionView CulturesView
      {
         get
         {
            return m_CulturesView;
         }
         private set
         {
            m_CulturesView = value;
            RaisePropertyChanged(() => CulturesView);
         }
      }

      #endregion Properties 

      #region Constructors (1) 

      public FlaggenVm(IMenueService p_MenueService, IEventAggregator p_EventAggregator)
      {
         m_EventAggregator = p_EventAggregator;
         m_MenueService = p_MenueService;
         m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
         LadeCultures();
      }

      #endregion Constructors 

      #region Eventhandling (2) 

      private void CulturesViewCurrentChanged(object p_Sender, EventArgs p_E)
      {
         ICultureInfoVm l_SelectedCultureVm = CulturesView.CurrentItem as ICultureInfoVm;
         if (l_SelectedCultureVm != null)
         {
            CultureInfo l_CultureInfo = new CultureInfo(l_SelectedCultureVm.IetfLanguageTag);
            System.Threading.Thread.CurrentThread.CurrentUICulture = l_CultureInfo;
            m_Publishing = true;
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Publish(l_CultureInfo);
            controls.Numeric.ChangeCulture();
         }
      }

      private void OnSpracheChanged(CultureInfo p_CultureInfo)
      {
         if (!m_Publishing)
         {
            // The cast holds because LadeCultures builds the view from an
            // ObservableCollection<ICultureInfoVm>.
            ObservableCollection<ICultureInfoVm> l_List = (ObservableCollection<ICultureInfoVm>)CulturesView.SourceCollection;
            // SingleOrDefault yields null when no item has the tag, leaving no current item, and
            // throws if two items share the tag.
            ICultureInfoVm l_ToSelect = l_List.SingleOrDefault(ci => ci.IetfLanguageTag.Equals(p_CultureInfo.IetfLanguageTag));
            // Moving to a different item raises CurrentChanged, which publishes again with
            // m_Publishing set. That second delivery reaches the else branch and only clears the
            // flag.
            CulturesView.MoveCurrentTo(l_ToSelect);
         }
         else
         {
            m_Publishing = false;
         }
      }

      #endregion Eventhandling 

      #region Methods (1) 

      // Private Methods (1) 

      private void LadeCultures()
      {
         ObservableCollection<CultureInfo> l_Cultures = m_MenueService.GetCultures();
         ObservableCollection<ICultureInfoVm> l_Vms = new ObservableCollection<ICultureInfoVm>();
         l_Cultures.ToList().ForEach(p_Ci => l_Vms.Add(m_MenueService.GetCultureVm(p_Ci)));
         CulturesView = new ListCollectionView(l_Vms);
         // The handler is attached only after the view is built, so positioning the view's initial
         // current item does not trigger a culture change.
         CulturesView.CurrentChanged += CulturesViewCurrentChanged;
      }

      #endregion Methods 
   }
}
