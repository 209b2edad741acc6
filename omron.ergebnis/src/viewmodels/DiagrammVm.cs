/*
 * Drives the small and enlarged characteristic-curve diagrams for one MPPT of the chosen wiring.
 * Event handlers write the wiring, the current MPPT and the site temperatures into the model
 * supplied by the diagram service. Wiring and MPPT changes call ZeichneDiagramm, which asks the
 * result-surface service for U/I and P/U point lists, a limit curve and the rated and recommended
 * points. It then reverses and filters them and publishes them as observable collections. The
 * commands show this same view model in a modal borderless window on the chosen tab, and Escape
 * closes it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Globalization;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.common;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.ergebnis.views;

namespace omron.ergebnis.viewmodels
{
    /// <summary>
    /// ViewModel für Diagramme
    /// </summary>
    public class DiagrammVm : NotificationObject, IDiagrammVm
    {
        #region Felder
        private readonly IDiagrammService m_DiagrammService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IErgebnisOberflaecheService m_ErgebnisOberflaecheService;
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Holds the wiring, the MPPT index and the temperature range; the property getters and
        /// ZeichneDiagramm read from it.
        /// </summary>
        private readonly IDiagrammM m_Model;
        /// <summary>
        /// The curve collections start empty, so bindings have a non-null source before the first
        /// draw. ZeichneDiagramm replaces these with new instances.
        /// </summary>
        private ObservableCollection<Point> m_P_U_MinimumTemperatur = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_P_U_MittlereTemperatur = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_P_U_MaximumTemperatur = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_U_I_MinusZehnGradCelsius = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_U_I_FuenfundzwanzigGradCelsius = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_U_I_FuenfundsiebzigGradCelsius = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_Limit = new ObservableCollection<Point>();
        /// <summary>
        /// Rated and Recommended hold at most one point each, and are cleared and refilled in place
        /// rather than replaced.
        /// </summary>
        private ObservableCollection<Point> m_Recommended = new ObservableCollection<Point>();
        private ObservableCollection<Point> m_Rated = new ObservableCollection<Point>();
        private ICommand m_UiCommand;
        private ICommand m_PuCommand;
        private ICommand m_EscCommand;
        /// <summary>
        /// The enlarged-diagram window while it is open, otherwise null; ShowLargeDiagramm and
        /// ExecuteEscCommand use it to choose between opening and closing.
        /// </summary>
        private Window m_Window;
        #endregion


        #region Konstruktoren

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="DiagrammVm"/> Klasse.
        /// </summary>
        /// <param name="p_DiagrammService">The p_ diagramm service.</param>
        /// <param name="p_EventAggregator">The p_ event aggregator.</param>
        /// <param name="p_VerwaltungsService">The p_ verwaltungs service.</param>
        /// <param name="p_ErgebnisOberflaecheService">The p_ ergebnis oberflaeche service.</param>
        /// <param name="p_UnityContainer">The p_ unity container.</param>
        public DiagrammVm(
            IDiagrammService p_DiagrammService,
            IEventAggregator p_EventAggregator,
            IVerwaltungsService p_VerwaltungsService,
            IErgebnisOberflaecheService p_ErgebnisOberflaecheService,
            IUnityContainer p_UnityContainer)
        {
            m_DiagrammService = p_DiagrammService;
            m_EventAggregator = p_EventAggregator;
            m_VerwaltungsService = p_VerwaltungsService;
            m_ErgebnisOberflaecheService = p_ErgebnisOberflaecheService;
            m_UnityContainer = p_UnityContainer;

            // The model must exist before subscribing, because the event handlers write into it.
            this.m_Model = this.m_DiagrammService.GetModel();

            // Navigation only refreshes the temperatures; the wiring choice and MPPT focus redraw
            // the curves.
            this.m_EventAggregator.GetEvent<NavigatedToErgebnisOverflaecheEvent>().Subscribe(this.NavigatedTo);
            this.m_EventAggregator.GetEvent<VerschaltungGewaehltEvent>().Subscribe(this.VerschaltungGewaehlt);
            this.m_EventAggregator.GetEvent<MpptGotFocusEvent>().Subscribe(this.MpptGotFocusEvent);

            Init();
        }
        #endregion

        #region private Methoden
        private void Init()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            PuCommand = new DelegateCommand(ExecutePu);
            UiCommand = new DelegateCommand(ExecuteUi);
            EscCommand = new DelegateCommand(ExecuteEscCommand);
        }

        private void ExecutePu()
        {
            ShowLargeDiagramm(DiagrammArt.P_U);
        }

        private void ExecuteUi()
        {
            ShowLargeDiagramm(DiagrammArt.U_I);
        }

        private void ExecuteEscCommand()
        {
            // The guard makes a repeated Escape harmless, and nulling the field lets the next
            // command open a new window.
            if (m_Window != null)
            {
                m_Window.Close();
                m_Window = null;
            }
        }

        private void MpptGotFocusEvent(int p_I)
        {
            // p_I is stored as is, in the model's zero-based form; the notification makes the
            // one-based AktuellerMppt text refresh.
            this.m_Model.AktuellerMppt = p_I;
            this.ZeichneDiagramm();
            this.RaisePropertyChanged(() => this.AktuellerMppt);
        }

        private void VerschaltungGewaehlt(Galnelio.Auslegung.Verschaltung p_Obj)
        {
            // The MPPT index is kept, so the new wiring is drawn for the previously selected MPPT.
            this.m_Model.Verschaltung = p_Obj;
            this.ZeichneDiagramm();
        }

        private void NavigatedTo(object p_Obj)
        {
            // Item1 is taken as the minimum and Item2 as the maximum.
            Tuple<double, double> minMaxTemperatur = m_VerwaltungsService.GetMinMaxTemperatur();
            this.m_Model.TemperaturMin = minMaxTemperatur.Item1;
            this.m_Model.TemperaturMax = minMaxTemperatur.Item2;
            // An empty property name tells WPF bindings that all properties changed, refreshing
            // the temperature texts and every curve.
            this.RaisePropertyChanged(string.Empty);
        }

        private void ZeichneDiagramm()
        {
            // Raw lists filled by the service through ref parameters; their order is reversed
            // below before publishing.
            List<Point> U_I_5_0 = new List<Point>();
            List<Point> U_I_25_0 = new List<Point>();
            List<Point> U_I_75_0 = new List<Point>();
            List<Point> P_U_Min = new List<Point>();
            List<Point> P_U_Mit = new List<Point>();
            List<Point> P_U_Max = new List<Point>();
            List<Point> limit = new List<Point>();

            Point recommended = new Point();
            Point rated = new Point();

            ObservableCollection<Point> U__I_75_0 = new ObservableCollection<Point>();
            ObservableCollection<Point> U__I_25_0 = new ObservableCollection<Point>();
            ObservableCollection<Point> U__I_min5_0 = new ObservableCollection<Point>();
            ObservableCollection<Point> P__U_Max = new ObservableCollection<Point>();
            ObservableCollection<Point> P__U_Mit = new ObservableCollection<Point>();
            ObservableCollection<Point> P__U_Min = new ObservableCollection<Point>();
            ObservableCollection<Point> limitMitVeraenderung = new ObservableCollection<Point>();

            // Rated and Recommended are cleared in place. Without a wiring or a module at this
            // MPPT they stay empty, and the other curves become the empty collections created
            // above.
            Recommended.Clear();
            Rated.Clear();
            Limit.Clear();
            if (m_Model.Verschaltung != null && m_Model.Verschaltung.getPVModulAnMPPT(m_Model.AktuellerMppt) != null)
            {
                // Argument order matters. The service fills U/I at 75, 25 and the lowest
                // temperature, then the limit curve, then P/U at maximum, middle and minimum
                // temperature, then the rated and recommended points. The string count is
                // converted to double for the call.
                m_ErgebnisOberflaecheService.GetDiagrammPunkte(m_Model.Verschaltung.getPVModulAnMPPT(m_Model.AktuellerMppt), m_Model.Verschaltung.Wechselrichter, m_Model.Verschaltung.getModuleProStringAmMPPT(m_Model.AktuellerMppt), Convert.ToDouble(m_Model.Verschaltung.getAnzahlStraengeAnMPPT(m_Model.AktuellerMppt)), m_Model.AktuellerMppt, ref U_I_75_0, ref U_I_25_0, ref U_I_5_0, ref limit, ref P_U_Max, ref P_U_Mit, ref P_U_Min, ref rated, ref recommended);
                Rated.Add(rated);
                Recommended.Add(recommended);
                // Every list is copied in reverse, so service points [A, B, C] are published as
                // [C, B, A]. The limit curve is copied without filtering.
                for (int i = limit.Count - 1; i >= 0; i--)
                {
                    Point point = limit[i];
                    limitMitVeraenderung.Add(point);
                }
                for (int i = U_I_75_0.Count - 1; i >= 0; i--)
                {
                    // U/I curves drop every (0,0) point wherever it occurs; for example
                    // [(0,0),(10,8),(0,0)] publishes [(10,8)].
                    if (U_I_75_0[i].X == 0 && U_I_75_0[i].Y == 0)
                    {
                        continue;
                    }
                    U__I_75_0.Add(U_I_75_0[i]);
                }
                for (int i = U_I_25_0.Count - 1; i >= 0; i--)
                {
                    if (U_I_25_0[i].X == 0 && U_I_25_0[i].Y == 0)
                    {
                        continue;
                    }
                    U__I_25_0.Add(U_I_25_0[i]);
                }
                for (int i = U_I_5_0.Count - 1; i >= 0; i--)
                {
                    if (U_I_5_0[i].X == 0 && U_I_5_0[i].Y == 0)
                    {
                        continue;
                    }
                    U__I_min5_0.Add(U_I_5_0[i]);
                }
                for (int i = P_U_Max.Count - 1; i >= 0; i--)
                {
                    // P/U curves drop (0,0) only at index 0 of the service list, which would be
                    // the last published point, and keep a (0,0) anywhere else. Example:
                    // [(0,0),(5,100),(0,0)] publishes [(0,0),(5,100)].
                    if (i == 0 && P_U_Max[i].X == 0 && P_U_Max[i].Y == 0)
                    {
                        continue;
                    }
                    P__U_Max.Add(P_U_Max[i]);
                }
                for (int i = P_U_Mit.Count - 1; i >= 0; i--)
                {
                    if (i == 0 && P_U_Mit[i].X == 0 && P_U_Mit[i].Y == 0)
                    {
                        continue;
                    }
                    P__U_Mit.Add(P_U_Mit[i]);
                }
                for (int i = P_U_Min.Count - 1; i >= 0; i--)
                {
                    // Same rule as the two P/U loops above, written as nested checks.
                    if (i == 0)
                    {
                        if (P_U_Min[i].X == 0 && P_U_Min[i].Y == 0)
                        {
                            continue;
                        }

                    }
                    P__U_Min.Add(P_U_Min[i]);
                }
            }
            // Assigning through the setters raises the change notifications, so bound charts
            // switch to the new collections.
            Limit = limitMitVeraenderung;
            U_I_FuenfundsiebzigGradCelsius = U__I_75_0;
            U_I_FuenfundzwanzigGradCelsius = U__I_25_0;
            U_I_MinusZehnGradCelsius = U__I_min5_0;
            P_U_MaximumTemperatur = P__U_Max;
            P_U_MittlereTemperatur = P__U_Mit;
            P_U_MinimumTemperatur = P__U_Min;
        }

        /// <summary>
        /// Toggles the enlarged view: with no window open it builds one, otherwise it closes the
        /// open one.
        /// </summary>
        private void ShowLargeDiagramm(DiagrammArt p_DiagrammArt)
        {
            //  auf das Objekt prüfen
            if (m_Window == null)
            {
                // neues Fenster mit dem View öffnen
                DiagrammV view = m_UnityContainer.Resolve<DiagrammV>();
                // The enlarged view binds to this same instance, so redraws while it is open
                // appear in both views.
                view.DataContext = this;
                switch (p_DiagrammArt)
                {
                    case DiagrammArt.P_U:
                        // tabP and tabUI are elements of the view; a DiagrammArt other than these
                        // two leaves the view's default tab selected.
                        view.tabP.IsSelected = true;
                        break;
                    case DiagrammArt.U_I:
                        view.tabUI.IsSelected = true;
                        break;
                }
                // The window is owned by and centred on the main window, borderless, and sized to
                // three quarters of the main window's current size: a 1200 x 800 main window gives
                // a 900 x 600 diagram.
                m_Window = new Window
                {
                    Background = Brushes.White,
                    BorderThickness = new Thickness(0),
                    ResizeMode = ResizeMode.NoResize,
                    ShowInTaskbar = false,
                    WindowStartupLocation = WindowStartupLocation.CenterOwner,
                    WindowState = WindowState.Normal,
                    WindowStyle = WindowStyle.None,
                    Owner = Application.Current.MainWindow,
                    Content = view,
                    Height = Application.Current.MainWindow.ActualHeight * 0.75,
                    Width = Application.Current.MainWindow.ActualWidth * 0.75
                };
                // Escape is the keyboard way out of the borderless window. It is routed through
                // EscCommand so that m_Window is reset as well.
                m_Window.InputBindings.Add(new KeyBinding(EscCommand, new KeyGesture(Key.Escape)));
                // ShowDialog blocks until the window closes, so the calling command does not
                // return while the diagram is shown.
                m_Window.ShowDialog();
            }
            else
            {
                // Reached only while m_Window is still set; closes it instead of opening a second
                // window.
                m_Window.Close();
                m_Window = null;
            }
        }

        #endregion

        #region public Eigenschaften
        /// <summary>
        /// Gibt die /oder setzt die U/I-Kennlinie bei -5°C.
        /// </summary>
        public ObservableCollection<Point> U_I_MinusZehnGradCelsius
        {
            get
            {
                return m_U_I_MinusZehnGradCelsius;
            }
            set
            {
                m_U_I_MinusZehnGradCelsius = value;
                RaisePropertyChanged(() => U_I_MinusZehnGradCelsius);
            }
        }
        /// <summary>
        /// Gibt die /oder setzt die U/I-Kennlinie bei 25°C.
        /// </summary>
        public ObservableCollection<Point> U_I_FuenfundzwanzigGradCelsius
        {
            get
            {
                return m_U_I_FuenfundzwanzigGradCelsius;
            }
            set
            {
                m_U_I_FuenfundzwanzigGradCelsius = value;
                RaisePropertyChanged(() => U_I_FuenfundzwanzigGradCelsius);
            }
        }
        /// <summary>
        /// Gibt die /oder setzt die U/I-Kennlinie bei 75°C.
        /// </summary>
        public ObservableCollection<Point> U_I_FuenfundsiebzigGradCelsius
        {
            get
            {
                return m_U_I_FuenfundsiebzigGradCelsius;
            }
            set
            {
                m_U_I_FuenfundsiebzigGradCelsius = value;
                RaisePropertyChanged(() => U_I_FuenfundsiebzigGradCelsius);
            }
        }
        /// <summary>
        /// Gibt die / oder setzt die Parabel für Umgebung &lt; = 5°C.
        /// </summary>
        public ObservableCollection<Point> Limit
        {
            get
            {
                return m_Limit;
            }
            set
            {
                m_Limit = value;
                // Also notifies U_I_MinusZehnGradCelsius, so bindings on that curve re-read
                // together with the limit.
                RaisePropertyChanged(() => U_I_MinusZehnGradCelsius);
                RaisePropertyChanged(() => Limit);
            }
        }
        /// <summary>
        /// /oder setzt die Parabel.
        /// </summary>
        public ObservableCollection<Point> Rated
        {
            get { return m_Rated; }
            set
            {
                m_Rated = value;
                RaisePropertyChanged(() => Rated);
                // Like Limit, also notifies U_I_MinusZehnGradCelsius so that curve's bindings
                // re-read.
                RaisePropertyChanged(() => U_I_MinusZehnGradCelsius);
            }
        }
        /// <summary>
        /// Gibt die /oder setzt die Parabel.
        /// </summary>
        public ObservableCollection<Point> Recommended
        {
            get { return m_Recommended; }
            set
            {
                m_Recommended = value;
                RaisePropertyChanged(() => Recommended);
            }
        }
        /// <summary>
        /// /oder setzt die Kennlinie der minimal zulässigen Temperatur.
        /// </summary>
        public ObservableCollection<Point> P_U_MinimumTemperatur
        {
            get
            {
                return m_P_U_MinimumTemperatur;
            }
            set
            {
                m_P_U_MinimumTemperatur = value;
                RaisePropertyChanged(() => P_U_MinimumTemperatur);
            }
        }
        /// <summary>
        /// /oder setzt die Kennlinien der Mittleren Temperatur.
        /// </summary>
        public ObservableCollection<Point> P_U_MittlereTemperatur
        {
            get
            {
                return m_P_U_MittlereTemperatur;
            }
            set
            {
                m_P_U_MittlereTemperatur = value;
                RaisePropertyChanged(() => P_U_MittlereTemperatur);
            }
        }
        /// <summary>
        /// /oder setzt die Kennlinie der maximalen Temperatur.
        /// </summary>
        public ObservableCollection<Point> P_U_MaximumTemperatur
        {
            get
            {
                return m_P_U_MaximumTemperatur;
            }
            set
            {
                m_P_U_MaximumTemperatur = value;
                RaisePropertyChanged(() => P_U_MaximumTemperatur);
            }
        }
        /// <summary>
        /// Gibt die /oder setzt die Nummer des aktuellen Mppt.
        /// </summary>
        public string AktuellerMppt
        {
            get
            {
                // Shows the zero-based model index one-based: index 0 displays as 1.
                return (m_Model.AktuellerMppt + 1).ToString(CultureInfo.CurrentUICulture);
            }
            set
            {
                int mppt;
                // Input is one-based: entering 3 stores index 2 and redraws. Text that does not
                // parse changes nothing, but the notification still makes the binding re-read and
                // show the stored value.
                if (int.TryParse(value, out mppt))
                {
                    m_Model.AktuellerMppt = mppt - 1;
                    ZeichneDiagramm();
                }
                RaisePropertyChanged(() => AktuellerMppt);
            }
        }
        /// <summary>
        /// Die min. Temperatur am Standort
        ///</summary>
        public string TemperaturMin
        {
            get
            {
                // Formatted with the UI culture and suffixed with °C; for example -12.5 shows as
                // -12,5°C under a culture with a decimal comma.
                return m_Model.TemperaturMin.ToString(CultureInfo.CurrentUICulture) + "°C";
            }
        }
        /// <summary>
        /// Die max. Temperatur am Standort
        ///</summary>
        public string TemperaturMax
        {
            get
            {
                return m_Model.TemperaturMax.ToString(CultureInfo.CurrentUICulture) + "°C";
            }
        }
        /// <summary>
        /// Commands have private setters and are assigned once in InitCommands; the notification
        /// lets any binding made earlier pick them up.
        /// </summary>
        public ICommand UiCommand
        {
            get
            {
                return m_UiCommand;
            }
            private set
            {
                m_UiCommand = value;
                RaisePropertyChanged(() => UiCommand);
            }
        }
        public ICommand PuCommand
        {
            get
            {
                return m_PuCommand;
            }
            private set
            {
                m_PuCommand = value;
                RaisePropertyChanged(() => PuCommand);
            }
        }
        public ICommand EscCommand
        {
            get
            {
                return m_EscCommand;
            }
            private set
            {
                m_EscCommand = value;
                RaisePropertyChanged(() => EscCommand);
            }
        }
        #endregion
    }
}
