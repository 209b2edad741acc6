/*
 * Builds the list of wiring viewmodels shown for a designed or loaded combination and keeps the
 * auslegungs service's combination list in step with it. A finished design, through the interface
 * service's optimal combination, or a loaded project feeds AddKombination. AddKombination resets
 * the service's list to hold just that combination, clears the current selection and creates one
 * numbered VerschaltungVm per wiring that is used at least once. When a wiring viewmodel reports a
 * finished rewiring, the result is written back into the service and combination 0 is published
 * for the project result. On project save, combination 0, or null, is handed to the management
 * service.
 */
namespace omron.ergebnis.viewmodels
{
  using System.Collections.ObjectModel;
  using System.Linq;
  using System.Windows;
  using omron.contracts.data;
  using omron.contracts.events;
  using omron.contracts.models;
  using omron.contracts.services;
  using omron.contracts.viewmodels;
  using Microsoft.Practices.Prism.Events;
  using Microsoft.Practices.Prism.ViewModel;
  using Microsoft.Practices.Unity;
  using Galnelio.Auslegung;
  using Galnelio.Auslegung.Kombination;

  internal class NachverschaltungVm : NotificationObject, INachverschaltungVm
  {
    #region private members
    private readonly IUnityContainer m_UnityContainer;
    private readonly IEventAggregator m_EventAggregator;
    private readonly IVerwaltungsService m_VerwaltungsService;
    private readonly IErgebnisOberflaecheService m_ErgebnisOberflaecheService;
    private readonly IAuslegungsService m_AuslegungsService;

    private ObservableCollection<IVerschaltungVm> m_VerschaltungListe = new ObservableCollection<IVerschaltungVm>();
    private int m_VerschaltungCounter;
    #endregion

    #region constructors

    public NachverschaltungVm(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator, IVerwaltungsService p_VerwaltungsService, IErgebnisOberflaecheService p_ErgebnisOberflaecheService, IAuslegungsService p_AuslegungsService)
    {
      m_UnityContainer = p_UnityContainer;
      m_EventAggregator = p_EventAggregator;
      m_VerwaltungsService = p_VerwaltungsService;
      m_ErgebnisOberflaecheService = p_ErgebnisOberflaecheService;
      m_AuslegungsService = p_AuslegungsService;

      m_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Subscribe(AuslegungAbgeschlossen);
      m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Subscribe(SpeichereDatenInProjekt);
      m_EventAggregator.GetEvent<NachverschaltungAbgeschlossen>().Subscribe(NachverschaltungAbgeschlossen);
      m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(ProjektGeladen);
    }

    #endregion

    #region events methods

    /// <summary>
    /// A null project leaves the current list and the service state untouched.
    /// </summary>
    private void ProjektGeladen(IProjekt p_Projekt)
    {
      if (p_Projekt != null)
      {
        AddKombination(p_Projekt.Kombination);
      }
    }

    /// <summary>
    /// Raised by VerschaltungVm after a rewiring; combination 0 is the one AddKombination stored,
    /// the only one it adds.
    /// </summary>
    private void NachverschaltungAbgeschlossen(IVerschaltungM p_VerschaltungM)
    {
      m_AuslegungsService.SetVerschaltungInKombination(p_VerschaltungM);
      m_EventAggregator.GetEvent<AktualisiereErgebnisProjektEvent>().Publish(m_AuslegungsService.GetKombination().getKombination(0));
    }

    /// <summary>
    /// Saves only the first combination; when there is no list or it is empty, null is saved
    /// instead.
    /// </summary>
    private void SpeichereDatenInProjekt(object p_O)
    {
      if (m_AuslegungsService.GetKombination() != null && m_AuslegungsService.GetKombination().getKombinationen() != null && m_AuslegungsService.GetKombination().getKombinationen().Count > 0)
      {
        m_VerwaltungsService.SpeicherAuslegung(m_AuslegungsService.GetKombination().getKombination(0));
      }
      else
      {
        m_VerwaltungsService.SpeicherAuslegung(null);
      }
    }

    /// <summary>
    /// Visibility depends on p_Obj alone: a null result still goes through AddKombination, and then
    /// the area is collapsed.
    /// </summary>
    private void AuslegungAbgeschlossen(DataList p_Obj)
    {
      AddKombination(m_ErgebnisOberflaecheService.GetOptimaleKombination(p_Obj));

      AuslegungVisibility = p_Obj != null ? Visibility.Visible : Visibility.Collapsed;
    }

    #endregion

    #region public methods

    /// <summary>
    /// Order matters here. The service list is reset first so that stale combinations are dropped.
    /// The null selection is then published before the new viewmodels are built, because their
    /// SetModel publishes the expanded wiring.
    /// </summary>
    private void AddKombination(Data p_Kombination)
    {
      m_AuslegungsService.SetKombination(new DataList());

      // The list is replaced rather than cleared, and the counter is reset so numbering restarts
      // at 1; bindings learn of the new instance only through the blanket notification at the end.
      m_VerschaltungListe = new ObservableCollection<IVerschaltungVm>();
      m_VerschaltungCounter = 0;

      m_EventAggregator.GetEvent<VerschaltungGewaehltEvent>().Publish(null);

      if (m_AuslegungsService.GetKombination() == null)
      {
        m_AuslegungsService.SetKombination(new DataList());
      }

      if (p_Kombination != null)
      {
        m_AuslegungsService.GetKombination().addKombination(p_Kombination);
        // The site's cos phi is read once and used for every wiring's power ratio.
        double l_CosPhi = m_VerwaltungsService.LadeGeneratorStandort().CosPhi;

        System.Collections.Generic.List<Verschaltung> l_Verschaltungen = p_Kombination.getVerschaltungen(true);

        if (l_Verschaltungen != null)
        {
          for (int l_Index = 0; l_Index < l_Verschaltungen.Count; l_Index++)
          {
            // Wirings used zero times get no viewmodel; the getVerschaltungen list and
            // m_listVerschaltungenWieOft are indexed in parallel.
            if (p_Kombination.m_listVerschaltungenWieOft[l_Index] != 0)
            {
              IVerschaltungVm l_VerschaltungVm = m_UnityContainer.Resolve<IVerschaltungVm>();
              IVerschaltungM l_VerschaltungM = m_UnityContainer.Resolve<IVerschaltungM>();

              l_VerschaltungM.Verschaltung = l_Verschaltungen[l_Index];
              l_VerschaltungM.Anzahl = p_Kombination.m_listVerschaltungenWieOft[l_Index];
              l_VerschaltungM.Leistungsverhaeltnis = l_Verschaltungen[l_Index].getLeistungsverhaeltnis_prozent(true, true, l_CosPhi);

              l_VerschaltungM.MpptListe = new ObservableCollection<IMpptEingabeM>();

              // A stored yield is reused, otherwise it is calculated. The entries carry the index
              // of their wiring (l_Index). On failure, yield and ratio keep the model's values.
              var l_Ertrag = m_ErgebnisOberflaecheService.HasErtrag() ? m_ErgebnisOberflaecheService.GetErtag() : m_ErgebnisOberflaecheService.CalcErtrag();

              if (l_Ertrag.Erfolgreich)
              {
                l_VerschaltungM.Jahresertrag = l_Ertrag.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == l_Index).Ertrag;
                l_VerschaltungM.PerformanceRation = l_Ertrag.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == l_Index).PerformanceRatio;
              }


              // Creates one input entry per MPPT tracker of this wiring's inverter, filled with
              // the module count per string, the string count and the module field for tracker
              // l_Index2.
              for (int l_Index2 = 0; l_Index2 < l_Verschaltungen[l_Index].Wechselrichter.AnzahlMppTracker; l_Index2++)
              {
                IMpptEingabeM l_MpptEingabeM = m_UnityContainer.Resolve<IMpptEingabeM>();

                l_MpptEingabeM.ModuleAnzahl = l_Verschaltungen[l_Index].getAnzahlModuleProStrangAnMPPT(l_Index2);
                l_MpptEingabeM.Strang = l_Verschaltungen[l_Index].getAnzahlStraengeAnMPPT(l_Index2);
                l_MpptEingabeM.Modulfeld = l_Verschaltungen[l_Index].getDachVonMPPT(l_Index2);
                l_VerschaltungM.MpptListe.Add(l_MpptEingabeM);
              }

              //Die erste Verschaltung expanden
              l_VerschaltungM.IsExpanded = l_Index == 0;

              // Only index 0 starts expanded, so if that wiring is skipped for a zero count, none
              // is expanded; SetModel publishes the selection for the expanded one.
              l_VerschaltungVm.SetModel(l_VerschaltungM);
              AddVerschaltung(l_VerschaltungVm);
            }
          }
        }
      }

      RaisePropertyChanged(string.Empty);
    }

    /// <summary>
    /// Numbers wirings consecutively from 1 in the order added, counting only the kept ones. With
    /// counts [2, 0, 1], the wirings at indexes 0 and 2 get numbers 1 and 2, while the yield
    /// lookups still use the raw index.
    /// </summary>
    private void AddVerschaltung(IVerschaltungVm p_VerschaltungVm)
    {
      if (m_VerschaltungListe == null)
      {
        m_VerschaltungListe = new ObservableCollection<IVerschaltungVm>();
      }
      m_VerschaltungCounter++;
      p_VerschaltungVm.VerschaltungsNummer = m_VerschaltungCounter;
      m_VerschaltungListe.Add(p_VerschaltungVm);
    }

    #endregion

    #region Properties
    public ObservableCollection<IVerschaltungVm> VerschaltungListe
    {
      get { return m_VerschaltungListe; }
      set
      {
        m_VerschaltungListe = value;
        RaisePropertyChanged(() => VerschaltungListe);
      }
    }
    private Visibility m_AuslegungVisibility;

    /// <summary>
    /// Becomes Visible only after a design result arrives that is not null.
    /// </summary>
    public Visibility AuslegungVisibility
    {
      get { return m_AuslegungVisibility; }
      set
      {
        m_AuslegungVisibility = value;
        RaisePropertyChanged(() => AuslegungVisibility);
      }
    }

    #endregion

  }
}
