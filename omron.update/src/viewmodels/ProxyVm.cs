/*
 * Lets a dialog edit the proxy settings of the update service through bound properties and two
 * commands. The constructor and each navigation to the view copy the service's proxy model into a
 * local model. The properties read and write only that copy, and they raise a change notice only
 * when a value really changes. OK is offered while the proxy is off, or when the host is a
 * non-empty, well-formed URI string; it then hands the copy to the service and closes the dialog.
 * Cancel closes the dialog without handing anything back, and a language change event sets the
 * culture of the shared translation manager.
 */
namespace omron.update.viewmodels
{
	using System.Windows.Input;
	using Microsoft.Practices.Prism.Events;
	using Microsoft.Practices.Prism.Regions;
	using Microsoft.Practices.Prism.ViewModel;
	using omron.common;
	using omron.contracts.events;
	using omron.contracts.models;
	using omron.contracts.services;
	using omron.contracts.viewmodels;
	using omron.update.localization;
	using omron.update.models;
	using System.Globalization;

	/// <summary>
	/// Dialog view model that edits the proxy settings held by the update service. Edits go into
	/// a copy of the service's model and are handed back to it only when OK is chosen.
	/// </summary>
	public class ProxyVm : NotificationObject, IProxyVm, INavigationAware, IDialogViewModel
	{
		#region Felder

		private readonly IModalDialogService m_ModalDialogService;
		private readonly IEventAggregator m_EventAggregator;
		private readonly IUpdateService m_UpdateService;
		/// <summary>
		/// The copy made in LoadModel replaces this instance before the constructor returns.
		/// </summary>
		private IProxyM m_Model = new ProxyM();

		private ICommand m_OkCommand;
		private ICommand m_CancelCommand;

		#endregion Felder

		#region Constructors

		public ProxyVm(IUpdateService p_UpdateService, IModalDialogService p_ModalDialogService, IEventAggregator p_EventAggregator)
		{
			m_UpdateService = p_UpdateService;
			m_ModalDialogService = p_ModalDialogService;
			m_EventAggregator = p_EventAggregator;

			m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(this.SpracheChanged);

			// The model is loaded before the commands are built, because both can-execute checks
			// read m_Model.
			this.LoadModel();
			this.InitCommands();
		}

		#endregion Constructors

		#region Public Properties

		public ICommand OkCommand
		{
			get { return this.m_OkCommand; }
			private set
			{
				this.m_OkCommand = value;
				RaisePropertyChanged(() => this.OkCommand);
			}
		}

		public ICommand CancelCommand
		{
			get { return this.m_CancelCommand; }
			private set
			{
				this.m_CancelCommand = value;
				RaisePropertyChanged(() => this.CancelCommand);
			}
		}

		public bool UseProxy
		{
			get { return (null != m_Model) && (m_Model.UseProxy ); }

			set
			{
				if ( m_Model.UseProxy != value )
				{
					m_Model.UseProxy = value;
					RaisePropertyChanged(() => this.UseProxy);
				}
			}
		}

		public string ProxyHost
		{
			get { return (null != m_Model) ? m_Model.ProxyHost : string.Empty; }

			set
			{
				if (!string.Equals(m_Model.ProxyHost, value))
				{
					m_Model.ProxyHost = value;
					RaisePropertyChanged(() => this.ProxyHost);
				}
			}
		}

		public string ProxyPort
		{
			// A port of 0 is shown as an empty field; any other value is written with invariant
			// digits, e.g. 8080 becomes "8080".
			get { return (null != m_Model) ? ((m_Model.ProxyPort != 0) ? m_Model.ProxyPort.ToString(CultureInfo.InvariantCulture) : string.Empty) : string.Empty ; }

			set
			{
				int lInt;
				// Text that does not parse as an int, such as "80a" or an empty field, is ignored
				// and the model keeps its previous port, so clearing the field never sets the port
				// back to 0.
				if (int.TryParse(value, out lInt))
				{
					if (m_Model.ProxyPort != lInt)
					{
						m_Model.ProxyPort = lInt;
						RaisePropertyChanged(() => this.ProxyPort);
					}
				}
			}
		}

		public string ProxyUser
		{
			get { return (null != m_Model) ? m_Model.ProxyUser : string.Empty; }

			set
			{
				if (!string.Equals(m_Model.ProxyUser, value))
				{
					m_Model.ProxyUser = value;
					RaisePropertyChanged(() => this.ProxyUser);
				}
			}
		}
		
		public string ProxyPass
		{
			get { return m_Model.ProxyPass; }

			set
			{
				if (!string.Equals(m_Model.ProxyPass, value))
				{
					m_Model.ProxyPass = value;
					RaisePropertyChanged(() => this.ProxyPass);
				}
			}
		}
		
		#endregion Public Properties

		#region Public Methods

		public bool IsNavigationTarget(NavigationContext p_NavigationContext)
		{
			return true;
		}

		public void OnNavigatedFrom(NavigationContext p_NavigationContext)
		{
			// nothing to do
		}

		public void OnNavigatedTo(NavigationContext p_NavigationContext)
		{
			// Navigation copies the service's current model again.
			this.LoadModel();
		}

		#endregion Public Methods

		#region Private Methods

		private void LoadModel()
		{
			// A copy, so Cancel leaves the service's settings as they were.
			IProxyM l_Model = m_UpdateService.GetProxyModel();
			this.m_Model = new ProxyM { UseProxy = l_Model.UseProxy, ProxyHost = l_Model.ProxyHost, ProxyPort = l_Model.ProxyPort, ProxyUser = l_Model.ProxyUser, ProxyPass = l_Model.ProxyPass };
		}

		private void InitCommands()
		{
			this.OkCommand = new DelegateCommand(this.ExecuteOk, this.CanExecuteOk);
			this.CancelCommand = new DelegateCommand(this.ExecuteCancel, this.CanExecuteCancel);
		}

		private bool CanExecuteOk()
		{
			// && binds tighter than ||, so a disabled proxy always allows OK, while an enabled one
			// needs a non-empty host that Uri.IsWellFormedUriString accepts as relative or
			// absolute.
			return !m_Model.UseProxy || !string.IsNullOrEmpty(m_Model.ProxyHost) && System.Uri.IsWellFormedUriString(m_Model.ProxyHost, System.UriKind.RelativeOrAbsolute); 
		}

		private void ExecuteOk()
		{
			// The edited copy is handed back to the service, and then the dialog closes.
			this.m_UpdateService.SetProxyModel(m_Model);
			// The service receives a reference to this edited copy, not a new object.
			this.m_ModalDialogService.CloseDialog<ProxyVm>(this);
		}

		private bool CanExecuteCancel()
		{
			return true;
		}

		private void ExecuteCancel()
		{
			// close dialog
			this.m_ModalDialogService.CloseDialog<ProxyVm>(this);
		}

		private void SpracheChanged(CultureInfo p_CultureInfo)
		{
			TranslationManager.Instance.CurrentCulture = p_CultureInfo;
		}

		#endregion Private Methods
	}
}
