/*
 * Wraps one wiring model for display and lets the user rewire its MPPT trackers. SetModel copies
 * the wiring's values, rebuilds one numbered MPPT input viewmodel per tracker entry and hooks each
 * one's Nachverschalten event back to this object. When an input fires that event, Nachverschalten
 * writes the edited inputs into the model and has the auslegungs service recompute the wiring. It
 * then stores the wiring in combination 0, recalculates that combination's yield, reloads itself
 * via SetModel and publishes the result for NachverschaltungVm. Whenever the wiring is expanded,
 * it is published as the selected wiring on the UI thread.
 */
namespace omron.ergebnis.viewmodels
{
  using System.Collections.ObjectModel;
  using System.Linq;
  using System.Globalization;
  using System.Threading;
  using System.Windows;
  using omron.contracts.events;
  using omron.contracts.models;
  using omron.contracts.services;
  using omron.contracts.viewmodels;
  using Microsoft.Practices.Prism.Events;
  using Microsoft.Practices.Prism.ViewModel;
  using Microsoft.Practices.Unity;
  using Galnelio.Auslegung;
  using Galnelio.Auslegung.Kombination;

  public class VerschaltungVm : NotificationObject, IVerschaltungVm
  {
    #region private members
    private readonly IUnityContainer m_UnityContainer;
    private readonly IVerschaltungM m_VerschaltungM;
    private readonly IEventAggregator m_EventAggregator;
    private readonly IAuslegungsService m_AuslegungsService;
    private readonly IErgebnisOberflaecheService m_ErgebnisOberflaecheService;

    private ObservableCollection<IMpptEingabeVm> m_MpptListe = new ObservableCollection<IMpptEingabeVm>();
    private int m_MpptCounter;
    #endregion

    #region constructors

    public VerschaltungVm(IUnityContainer p_UnityContainer, IVerschaltungM p_VerschaltungM, IEventAggregator p_EventAggregator, IAuslegungsService p_AuslegungsService, IErgebnisOberflaecheService p_ErgebnisOberflaecheService)
    {
      m_UnityContainer = p_UnityContainer;
      m_VerschaltungM = p_VerschaltungM;
      m_EventAggregator = p_EventAggregator;
      m_AuslegungsService = p_AuslegungsService;
      m_ErgebnisOberflaecheService = p_ErgebnisOberflaecheService;
    }

    #endregion

    #region events methods

    /// <summary>
    /// Collapsed wirings publish nothing, so only an expanded wiring becomes the selection.
    /// </summary>
    private void VerschaltungSelektiert()
    {
      if (IsExpanded)
      {
        if (Application.Current.CheckAccess())
        {
          m_EventAggregator.GetEvent<VerschaltungGewaehltEvent>().Publish(m_VerschaltungM.Verschaltung);
        }
        else
        {
          // Off the UI thread the publish is marshalled to the dispatcher, and Invoke waits for
          // it, so subscribers run on the UI thread.
          Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new ThreadStart(delegate { m_EventAggregator.GetEvent<VerschaltungGewaehltEvent>().Publish(m_VerschaltungM.Verschaltung); }));
        }
      }
    }
    #endregion

    #region public methods

    /// <summary>
    /// Numbers trackers from 1 in insertion order; SetModel resets the counter before refilling.
    /// </summary>
    private void AddMppt(IMpptEingabeVm p_MpptEingabeVm)
    {
      if (m_MpptListe == null)
      {
        m_MpptListe = new ObservableCollection<IMpptEingabeVm>();
      }
      m_MpptCounter++;
      p_MpptEingabeVm.MpptNummer = m_MpptCounter;
      m_MpptListe.Add(p_MpptEingabeVm);
    }

    /// <summary>
    /// Runs only when the model already holds MPPT entries; the viewmodels' current inputs then
    /// replace them, in list order.
    /// </summary>
    private void Nachverschalten()
    {
      if (m_VerschaltungM != null && m_VerschaltungM.MpptListe != null && m_VerschaltungM.MpptListe.Count > 0)
      {
        m_VerschaltungM.MpptListe.Clear();
        foreach (IMpptEingabeVm p_MpptEingabeVm in MpptListe)
        {
          m_VerschaltungM.MpptListe.Add(p_MpptEingabeVm.GetModel());
        }

        // Nachverschaltung rechnen
        IVerschaltungM l_Verschaltung = m_AuslegungsService.VerschalteNach(m_VerschaltungM);
        // The recomputed wiring keeps the current expansion state so that the rebuilt view stays
        // open.
        l_Verschaltung.IsExpanded = m_VerschaltungM.IsExpanded;
        m_AuslegungsService.SetVerschaltungInKombination(l_Verschaltung);

        // Ertrag berechnen
        DataList l_Kombination = m_AuslegungsService.GetKombination();
        var l_Ertrag = m_ErgebnisOberflaecheService.CalcErtrag(l_Kombination.getKombination(0));
        // On failure, the yield and ratio returned by the service are kept.
        if (l_Ertrag.Erfolgreich)
        {
          // The entries carry the index of their wiring in the combination.
          int l_Index = l_Kombination.getKombination(0).getVerschaltungen(false).IndexOf(l_Verschaltung.Verschaltung);
          l_Verschaltung.Jahresertrag = l_Ertrag.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == l_Index).Ertrag;
          l_Verschaltung.PerformanceRation = l_Ertrag.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == l_Index).PerformanceRatio;
        }

        // Erzeugt die View
        SetModel(l_Verschaltung);
        VerschaltungSelektiert();
        // NachverschaltungVm handles this by storing the wiring in the combination again and
        // publishing combination 0 for the project result.
        m_EventAggregator.GetEvent<NachverschaltungAbgeschlossen>().Publish(l_Verschaltung);
      }
    }

    /// <summary>
    /// Copies into the injected model instead of replacing it. The MPPT entries are taken over by
    /// reference, and each one gets a new viewmodel subscribed to Nachverschalten, so editing any
    /// tracker triggers a rewiring of this wiring.
    /// </summary>
    public void SetModel(IVerschaltungM p_VerschaltungM)
    {
      m_VerschaltungM.Verschaltung = p_VerschaltungM.Verschaltung;
      m_VerschaltungM.Anzahl = p_VerschaltungM.Anzahl;

      m_VerschaltungM.Jahresertrag = p_VerschaltungM.Jahresertrag;
      m_VerschaltungM.Leistungsverhaeltnis = p_VerschaltungM.Leistungsverhaeltnis;
      m_VerschaltungM.PerformanceRation = p_VerschaltungM.PerformanceRation;

      if (m_VerschaltungM.MpptListe == null)
      {
        m_VerschaltungM.MpptListe = new ObservableCollection<IMpptEingabeM>();
      }
      else
      {
        m_VerschaltungM.MpptListe.Clear();
      }
      m_MpptListe = new ObservableCollection<IMpptEingabeVm>();
      m_MpptCounter = 0;

      foreach (IMpptEingabeM l_MpptEingabeM in p_VerschaltungM.MpptListe)
      {
        IMpptEingabeVm l_MpptEingabeVm = m_UnityContainer.Resolve<IMpptEingabeVm>();
        m_VerschaltungM.MpptListe.Add(l_MpptEingabeM);
        l_MpptEingabeVm.SetModel(l_MpptEingabeM);
        l_MpptEingabeVm.Nachverschalten += Nachverschalten;
        AddMppt(l_MpptEingabeVm);
      }

      m_VerschaltungM.IsExpanded = p_VerschaltungM.IsExpanded;

      // The empty name refreshes every binding, including MpptListe, which was replaced without
      // its setter; after that the selection is published if the wiring is expanded.
      RaisePropertyChanged(string.Empty);

      VerschaltungSelektiert();
    }

    #endregion

    #region Properties

    public string PerformanceRation
    {
      // The ratio is scaled to percent and rounded to a whole number with group separators, e.g.
      // 0.834 shows as "83".
      get { return (m_VerschaltungM.PerformanceRation * 100.0).ToString("###,##0", CultureInfo.CurrentUICulture); }
    }

    public string Leistungsverhaeltnis
    {
      get { return m_VerschaltungM.Leistungsverhaeltnis.ToString("###,##0", CultureInfo.CurrentUICulture); }
    }

    public string Jahresertrag
    {
      // For example, 12345.6 shows as "12,346" under en-US; the group separator follows the UI
      // culture.
      get { return m_VerschaltungM.Jahresertrag.ToString("###,##0", CultureInfo.CurrentUICulture); }
    }

    /// <summary>
    /// Stored on the model and set by NachverschaltungVm when the viewmodel is added.
    /// </summary>
    public int VerschaltungsNummer
    {
      get { return m_VerschaltungM.VerschaltungsNummer; }
      set { m_VerschaltungM.VerschaltungsNummer = value; }
    }

    /// <summary>
    /// Setting it publishes the selection before notifying, so expanding a wiring makes it the
    /// selected one.
    /// </summary>
    public bool IsExpanded
    {
      get { return m_VerschaltungM.IsExpanded; }
      set
      {
        m_VerschaltungM.IsExpanded = value;
        VerschaltungSelektiert();
        RaisePropertyChanged(() => IsExpanded);
      }
    }

    public string Anzahl
    {
      get { return m_VerschaltungM.Anzahl.ToString(CultureInfo.CurrentUICulture); }
    }

    public ObservableCollection<IMpptEingabeVm> MpptListe
    {
      get { return m_MpptListe; }
      set
      {
        m_MpptListe = value;
        RaisePropertyChanged(() => MpptListe);
      }
    }

    #endregion

  }
}
