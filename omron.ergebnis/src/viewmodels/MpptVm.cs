/*
 * Presents one MPPT tracker's limit and voltage values as display strings for binding. SetModel
 * copies a source model's values into the model resolved at construction and then raises a change
 * for every property, so bound views re-read all getters. A language change raises the same
 * blanket notification, because each getter formats with CurrentUICulture at the moment it is
 * read.
 */
namespace omron.ergebnis.viewmodels
{
  using System.Globalization;
  using omron.contracts.events;
  using omron.contracts.models;
  using omron.contracts.viewmodels;
  using Microsoft.Practices.Prism.Events;
  using Microsoft.Practices.Prism.ViewModel;
  using Microsoft.Practices.Unity;

  public class MpptVm : NotificationObject, IMpptVm
  {
    #region private members
    private readonly IUnityContainer m_UnityContainer;
    private readonly IEventAggregator m_EventAggregator;
    private readonly IMpptM m_Model;
    #endregion

    #region constructors

    public MpptVm(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator)
    {
      m_UnityContainer = p_UnityContainer;
      m_EventAggregator = p_EventAggregator;
      // The model is resolved once here; SetModel later overwrites its fields instead of swapping
      // the reference.
      m_Model = m_UnityContainer.Resolve<IMpptM>();

      m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
    }

    #endregion

    #region events methods

    /// <summary>
    /// An empty property name tells WPF bindings that all properties changed, so every string is
    /// rebuilt in the new culture; the passed culture itself is not used.
    /// </summary>
    private void SpracheChanged(CultureInfo p_CultureInfo)
    {
      RaisePropertyChanged(string.Empty);
    }

    #endregion

    #region public methods

    /// <summary>
    /// Copies field by field, so p_MpptM must be non-null, and later changes to p_MpptM are not
    /// seen here.
    /// </summary>
    public void SetModel(IMpptM p_MpptM)
    {
      m_Model.Bezeichnung = p_MpptM.Bezeichnung;
      m_Model.DcStromMax = p_MpptM.DcStromMax;
      m_Model.IdcMax = p_MpptM.IdcMax;
      m_Model.UmppMax = p_MpptM.UmppMax;
      m_Model.UmppMin = p_MpptM.UmppMin;
      m_Model.UmppMiddleValue = p_MpptM.UmppMiddleValue;
      m_Model.UocMinTemperatur = p_MpptM.UocMinTemperatur;
      m_Model.UdcMax = p_MpptM.UdcMax;
      m_Model.LeerlaufSpannungBeiMinus10Grad = p_MpptM.LeerlaufSpannungBeiMinus10Grad;
      m_Model.MppSpannungBei25Grad = p_MpptM.MppSpannungBei25Grad;
      m_Model.MppSpannungBei70Grad = p_MpptM.MppSpannungBei70Grad;

      RaisePropertyChanged(string.Empty);
    }

    #endregion


    #region Properties

    public string Bezeichnung
    {
      get { return m_Model.Bezeichnung; }
    }

    public string MppSpannungBei70Grad
    {
      // F2 gives two decimals in the UI culture, e.g. 612.3 becomes "612.30" under en-US and
      // "612,30" under de-DE.
      get { return m_Model.MppSpannungBei70Grad.ToString("F2", CultureInfo.CurrentUICulture); }
    }

    public string MppSpannungBei25Grad
    {
      get { return m_Model.MppSpannungBei25Grad.ToString("F2", CultureInfo.CurrentUICulture); }
    }

    public string LeerlaufSpannungBeiMinus10Grad
    {
      get { return m_Model.LeerlaufSpannungBeiMinus10Grad.ToString("F2", CultureInfo.CurrentUICulture); }
    }

    public string DcStromMax
    {
      get { return m_Model.DcStromMax.ToString("F2", CultureInfo.CurrentUICulture); }
    }

    public string UmppMin
    {
      // With no format string the value uses its type's general format in the UI culture, unlike
      // the two-decimal getters.
      get { return m_Model.UmppMin.ToString(CultureInfo.CurrentUICulture); }
    }

    public string UmppMax
    {
      get { return m_Model.UmppMax.ToString(CultureInfo.CurrentUICulture); }
    }

    public string UmppMiddleValue
    {
      get { return m_Model.UmppMiddleValue.ToString(CultureInfo.CurrentUICulture); }
    }

    public string IdcMax
    {
      get { return m_Model.IdcMax.ToString(CultureInfo.CurrentUICulture); }
    }

    public string UdcMax
    {
      get { return m_Model.UdcMax.ToString(CultureInfo.CurrentUICulture); }
    }

    public string UocMinTemperatur
    {
      get { return m_Model.UocMinTemperatur.ToString("F2", CultureInfo.CurrentUICulture); }
    }


    #endregion

  }
}
