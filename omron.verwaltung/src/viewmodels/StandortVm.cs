using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.viewmodels;

namespace omron.verwaltung.viewmodels
{
   /// <summary>
   /// Standort zur Anzeige: Name in der aktuellen Sprache, Lage und Einstrahlung je Monat.
   /// </summary>
   public class StandortVm : NotificationObject, IStandortVm
   {
      private IDictionary<string, string> m_Names = new Dictionary<string, string>();
      private IList<double> m_Einstrahlungen = new List<double>();

      public StandortVm(IEventAggregator p_EventAggregator)
      {
         // Name und Zahlen hängen von der UI-Sprache ab
         p_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(p_Ci => RaisePropertyChanged(string.Empty));
      }

      public string Id { get; set; }

      public string Breitengrad { get; set; }

      public string Laengengrad { get; set; }

      public IDictionary<string, string> Names
      {
         get { return m_Names; }
         set
         {
            m_Names = value;
            RaisePropertyChanged(() => Name);
         }
      }

      /// <summary>
      /// Name in der UI-Sprache, sonst en-GB, sonst der erste vorhandene.
      /// </summary>
      public string Name
      {
         get
         {
            if (m_Names == null || m_Names.Count == 0)
            {
               return string.Empty;
            }
            string l_Tag = Thread.CurrentThread.CurrentUICulture.IetfLanguageTag;
            if (m_Names.ContainsKey(l_Tag))
            {
               return m_Names[l_Tag];
            }
            if (m_Names.ContainsKey("en-GB"))
            {
               return m_Names["en-GB"];
            }
            return m_Names.First().Value;
         }
      }

      public IList<double> Einstrahlungen
      {
         get { return m_Einstrahlungen; }
         set
         {
            m_Einstrahlungen = value;
            RaisePropertyChanged(() => Einstrahlung);
         }
      }

      /// <summary>
      /// Jahressumme der Einstrahlung (Summe der Monatswerte, kWh/m²).
      /// </summary>
      public double GetEinstrahlung()
      {
         return m_Einstrahlungen == null ? 0 : m_Einstrahlungen.Sum();
      }

      /// <summary>
      /// Jahressumme als Text in der UI-Sprache.
      /// </summary>
      public string Einstrahlung
      {
         get { return GetEinstrahlung().ToString("F0", CultureInfo.CurrentUICulture); }
      }
   }
}
