/*
 * Drives the update dialog: it shows installed and available program and database versions, lets
 * the user choose what to update, and reports status lines and progress per category. The
 * constructor asks the update service to check both categories, takes the service's update model,
 * builds the OK, Cancel and Proxy commands, and subscribes to status, progress and language
 * events. OK stores the model in the service, sets the Updating flag and starts the update. Status
 * events are marshalled to the UI thread and appended to the Datenbank or Programm status list;
 * once every chosen category has reported its end, Updating is cleared and both availability flags
 * are reset. Navigation writes the model to the service on leaving and fetches it again on
 * arrival.
 */
namespace omron.update.viewmodels
{
	using System;
	using System.Collections.ObjectModel;
	using System.ComponentModel;
	using System.Reflection;
	using System.Windows;
	using System.Windows.Input;
	using System.Windows.Threading;
	using Microsoft.Practices.Prism.Events;
	using Microsoft.Practices.Prism.Regions;
	using Microsoft.Practices.Prism.ViewModel;
	using omron.common;
	using omron.contracts.enums;
	using omron.contracts.events;
	using omron.contracts.models;
	using omron.contracts.services;
	using omron.contracts.viewmodels;
	using omron.update.localization;
	using omron.update.models;
	using Microsoft.Practices.Unity;
	using System.Globalization;

	public class UpdateVm : NotificationObject, IUpdateVm, INotifyPropertyChanged, INavigationAware, IDialogViewModel
	{
		#region Felder

		private readonly IUnityContainer m_UnityContainer;
		private readonly IUpdateService m_UpdateService;
		private readonly IModalDialogService m_DialogService;
		private IUpdateM m_Model = new UpdateM();
		private readonly IEventAggregator m_EventAggregator;

		private ICommand m_OkCommand;
		private ICommand m_CancelCommand;
		private ICommand m_ProxyCommand;

		/// <summary>
		/// True from ExecuteOk until each chosen category has reported its end in doUpdateStatus;
		/// while it is set, OK and Proxy cannot execute.
		/// </summary>
		private bool m_Updating;

		#endregion Felder

		#region private properties

		private bool Updating
		{
			get { return m_Updating; }

			set
			{
				m_Updating = value;
				RaisePropertyChanged( () => this.Updating);
			}
		}
		


		#endregion private properties

		#region Constructors

		public UpdateVm(IUnityContainer p_UnityContainer, IUpdateService p_UpdateService, IModalDialogService p_DialogService, IEventAggregator p_EventAggregator)
		{
			m_UnityContainer = p_UnityContainer;
			m_UpdateService = p_UpdateService;
			m_DialogService = p_DialogService;
			m_EventAggregator = p_EventAggregator;

			// The availability checks run before the model is fetched on the next line, and their
			// return values are not used here. Passing an empty name to RaisePropertyChanged tells
			// bindings that every property changed.
			this.checkForUpdates();

			this.m_Model = m_UpdateService.GetUpdateModel();
			this.InitCommands();
			this.initEvents();
		}

		#endregion Constructors

		#region Public Properties

		/// <summary>
		/// Gibt es verfuegbare Updates
		/// </summary>
		public bool CanUpdateProgramm
		{
			get { return (null != m_Model) && (m_Model.CanUpdateProgramm); }

			private set
			{
				// Only doUpdateStatus sets this, to false, once the update run has finished.
				m_Model.CanUpdateProgramm = value;
				RaisePropertyChanged(() => this.CanUpdateProgramm);
			}
		}

		public bool UpdateProgramm
		{
			get { return (null != m_Model) && (m_Model.UpdateProgramm); }

			set
			{
				if (m_Model.UpdateProgramm != value)
				{
					m_Model.UpdateProgramm = value;
					RaisePropertyChanged(() => this.UpdateProgramm);
				}
			}
		}

		/// <summary>
		/// Die aktuell installierten Programmversion
		/// </summary>
		public string ProgrammVersionLokal
		{
			get
			{
				return (null != m_Model) && (null != m_Model.ProgrammVersionLokal)
						   ? m_Model.ProgrammVersionLokal.ToString()
						   : string.Empty;
			}
		}

		/// <summary>
		/// Die verfuegbare Programmversion
		/// </summary>
		public string ProgrammVersionOnline
		{
			get
			{
				return (null != m_Model) && (null != m_Model.ProgrammVersionOnline)
						   ? m_Model.ProgrammVersionOnline.ToString()
						   : string.Empty;
			}
		}

		private double m_ProgrammProgress;

		public double ProgrammProgress
		{
			get { return m_ProgrammProgress; }

			private set
			{
				m_ProgrammProgress = value;
				RaisePropertyChanged(() => this.ProgrammProgress);
			}
		}

		private ObservableCollection<string> m_ProgrammStatus = new ObservableCollection<string>();

		public ObservableCollection<string> ProgrammStatus
		{
			get { return m_ProgrammStatus; }

			private set
			{
				m_ProgrammStatus = value;
				RaisePropertyChanged(() => this.ProgrammStatus);
			}
		}

		/// <summary>
		/// Gibt es verfuegbare Updates
		/// </summary>
		public bool CanUpdateDatenbank
		{
			get { return (null != m_Model) && (m_Model.CanUpdateDatenbank); }
			private set
			{
				m_Model.CanUpdateDatenbank = value;
				RaisePropertyChanged(() => this.CanUpdateDatenbank);
			}
		}

		public bool UpdateDatenbank
		{
			get { return (null != m_Model) && (m_Model.UpdateDatenbank); }
			set
			{
				if (m_Model.UpdateDatenbank != value)
				{
					m_Model.UpdateDatenbank = value;
					RaisePropertyChanged(() => this.UpdateDatenbank);
				}
			}
		}

		/// <summary>
		/// Die aktuell installierte Datenbankversionen
		/// </summary>
		public string DatenbankenInstalliert
		{
			get { return (null != m_Model) ? m_Model.DatenbankenInstalliert.ToString() : string.Empty; }
		}

		/// <summary>
		/// Die verfuegbaren Updates
		/// </summary>
		public string DatenbankenVerfuegbar
		{
			get
			{
				// An available count of 0 is shown as an empty field rather than "0".
				return (null != m_Model) && (m_Model.DatenbankenVerfuegbar != 0) ? m_Model.DatenbankenVerfuegbar.ToString() : string.Empty;
			}
		}

		private ObservableCollection<string> m_DatenbankStatus = new ObservableCollection<string>();

		public ObservableCollection<string> DatenbankStatus
		{
			get { return m_DatenbankStatus; }

			private set
			{
				m_DatenbankStatus = value;
				RaisePropertyChanged( () => this.DatenbankStatus);
			}
		}

		private double m_DatenbankProgress;

		public double DatenbankProgress
		{
			get { return m_DatenbankProgress; }

			private set
			{
				m_DatenbankProgress = value;
				RaisePropertyChanged( () => this.DatenbankProgress);
			}
		}

		public ICommand OkCommand
		{
			get { return this.m_OkCommand; }
			private set
			{
				this.m_OkCommand = value;
				RaisePropertyChanged( () => this.OkCommand);
			}
		}

		public ICommand CancelCommand
		{
			get { return this.m_CancelCommand; }
			private set
			{
				this.m_CancelCommand = value;
				RaisePropertyChanged( () => this.CancelCommand);
			}
		}
		
		public ICommand ProxyCommand
		{
			get { return this.m_ProxyCommand; }
			private set
			{
				this.m_ProxyCommand = value;
				RaisePropertyChanged( () => this.ProxyCommand);
			}
		}
		#endregion Public Properties

		#region Private Fields

		/// <summary>
		/// Set per category when its end message without a download name arrives; doUpdateStatus
		/// reads both to decide whether the whole run is done.
		/// </summary>
		private bool m_DatenbankFinished = false;
		private bool m_ProgrammFinished = false;

		#endregion Private Fields

		#region Private Methods

		private void checkForUpdates()
		{
			// Datenbank
			m_UpdateService.DatenbankupdateVerfuegbar();

			// Programmm
			m_UpdateService.ProgrammupdateVerfuegbar();

			// Raise all PropertyChanges
			this.RaisePropertyChanged(string.Empty);

		}

		private void InitCommands()
		{
			this.OkCommand = new DelegateCommand(this.ExecuteOk, this.CanExecuteOk);
			this.CancelCommand = new DelegateCommand(this.ExecuteCancel, this.CanExecuteCancel);
			this.ProxyCommand = new DelegateCommand(this.ExecuteProxy, this.CanExecuteProxy);
		}

		private bool CanExecuteOk()
		{
			// OK needs no update running and at least one category that is both available and
			// chosen. Example: the database is available but unchecked, and the program is checked
			// but unavailable, so the result is false.
			return !Updating && ((CanUpdateDatenbank && UpdateDatenbank) || (CanUpdateProgramm && UpdateProgramm));
		}

		private void ExecuteOk()
		{
			// Only the selection is checked here; availability is covered by CanExecuteOk. The
			// model is handed to the service before StartUpdate is called.
			if ( (UpdateProgramm)||(UpdateDatenbank) )
			{
				m_UpdateService.SetUpdateModel(m_Model);

				this.Updating = true;
				this.m_UpdateService.StartUpdate( ); 
			}
		}

		private bool CanExecuteCancel()
		{
			return true; 
		}

		private void ExecuteCancel()
		{
			// close dialog
			this.m_DialogService.CloseDialog<UpdateVm>(this);
		}

		private bool CanExecuteProxy()
		{
			return !Updating;
		}

		private void ExecuteProxy()
		{
			// The proxy dialog is opened through the service; CanExecuteProxy disables this while
			// an update runs.
			m_UpdateService.ShowProxyDialog();
		}

		private void initEvents()
		{
			this.m_EventAggregator.GetEvent<UpdateStatusChangeEvent>().Subscribe(this.OnUpdateStatusChange);
			this.m_EventAggregator.GetEvent<UpdateProgressChangedEvent>().Subscribe(this.OnUpdateProgressChange);
			this.m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(this.OnSpracheChanged);

		}
		
		/// <summary>
		/// Item1 is the category and Item2 is true for a start and false for an end. Item3 is a
		/// download name, or empty for the category as a whole, and Item4 marks a failed download
		/// on an end message.
		/// </summary>
		private void doUpdateStatus(Tuple<UpdateKategorie, bool, string, bool> p_Daten)
		{
			string lKat = string.Empty;
			switch (p_Daten.Item1)
			{
				case UpdateKategorie.Datenbank:
					lKat = "Datenbank";
					break;

				case UpdateKategorie.Programm:
					lKat = "Programm";
					break;
			}

			// The category name selects the list by reflection: Datenbank reads DatenbankStatus
			// and Programm reads ProgrammStatus, so renaming either property breaks this lookup.
			PropertyInfo lProp = this.GetType().GetProperty(string.Format("{0}Status", lKat));
			ObservableCollection<string> lStatus = (ObservableCollection<string>)lProp.GetValue(this, null);
			if (p_Daten.Item2 )
			{
				// start
				if (string.IsNullOrEmpty(p_Daten.Item3))
				{
					// Resource keys are built the same way, e.g. DatenbankUpdate_Starte or
					// ProgrammUpdate_Starte.
					string lTextId = string.Format("{0}Update_Starte", lKat);
					lStatus.Add(Resources.ResourceManager.GetString(lTextId));
					
				}
				else
				{
					lStatus.Add(string.Format(Resources.Update_StarteDownload, p_Daten.Item3));
				}
			}
			else
			{
				// end
				if (string.IsNullOrEmpty(p_Daten.Item3))
				{
					string lTextId = string.Format("{0}Update_Ende", lKat);
					lStatus.Add(Resources.ResourceManager.GetString(lTextId));
					
					if ( p_Daten.Item1 == UpdateKategorie.Datenbank )			m_DatenbankFinished = true;
					else if ( p_Daten.Item1 == UpdateKategorie.Programm )		m_ProgrammFinished = true;

					// A category that was not chosen counts as done. Example: both are chosen and
					// the database end arrives first, so the program is still pending and Updating
					// stays true. When the program end follows, both checks pass and the run is
					// closed.
					if ((!UpdateDatenbank || m_DatenbankFinished) && (!UpdateProgramm || m_ProgrammFinished))
					{
						this.Updating = false;
						CanUpdateDatenbank = false;
						CanUpdateProgramm = false;
					}
				}
				else
				{
					// A download end rewrites the last status line by appending the success or
					// failure text to the start-download line added before it. This needs at least
					// one line in the list; otherwise index -1 throws.
					if ( p_Daten.Item4 )
						lStatus[lStatus.Count - 1] = string.Format("{0}{1}", lStatus[lStatus.Count - 1], Resources.Update_DownloadFehlerhaft);
					else
						lStatus[lStatus.Count - 1] = string.Format("{0}{1}", lStatus[lStatus.Count - 1], Resources.Update_DownloadErfolgreich);
				}
			}
		}

		private void OnUpdateStatusChange(Tuple<UpdateKategorie, bool, string, bool> p_Daten)
		{
			if (Application.Current != null)
			{
				// The status lists are ObservableCollections bound to the view, so they are
				// changed on the UI thread, and Invoke waits until doUpdateStatus has run. Without
				// a current Application, the message is dropped.
				Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, new Action<Tuple<UpdateKategorie, bool, string, bool>>(this.doUpdateStatus), p_Daten);
			}
		}

		private void OnUpdateProgressChange(Tuple<UpdateKategorie, double> p_Daten)
		{
			// Progress values are set on the calling thread; a category other than these two is
			// ignored.
			switch (p_Daten.Item1)
			{
				case UpdateKategorie.Datenbank:
					DatenbankProgress = p_Daten.Item2;
					break;

				case UpdateKategorie.Programm:
					ProgrammProgress = p_Daten.Item2;
					break;
			}
		}

		private void OnSpracheChanged(CultureInfo p_CultureInfo)
		{
			TranslationManager.Instance.CurrentCulture = p_CultureInfo;
		}
		#endregion Private Methods

		#region INavigationAware Members

		public bool IsNavigationTarget(NavigationContext navigationContext)
		{
			return true;
		}

		public void OnNavigatedFrom(NavigationContext navigationContext)
		{
			// Leaving the view writes the current choices back to the service, and OnNavigatedTo
			// fetches the model again.
			m_UpdateService.SetUpdateModel(m_Model);
		}

		public void OnNavigatedTo(NavigationContext navigationContext)
		{
			m_Model = m_UpdateService.GetUpdateModel();
		}

		#endregion
	}
}
