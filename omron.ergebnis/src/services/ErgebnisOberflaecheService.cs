/*
 * Builds the result page's data: current-voltage and power-voltage diagrams rendered to images,
 * the choice of one wiring combination out of a design result, and the yearly yield of a
 * combination. Design results come in through the setter or Prism events and are kept in
 * m_Ergebnis. Weather synthesis results are cached per orientation and tilt by CalcEinstrahlungen.
 * Generator and location change events restart a one-second timer, and its thread-pool callback
 * rebuilds that cache. CalcErtrag holds the same lock as that callback, runs any pending rebuild
 * itself, then reads the cache to compute per-wiring yields and performance ratios into m_Ertrag,
 * which the project save event persists.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Microsoft.Practices.Unity;
using System.Windows;
using System.IO;
using System.Linq;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Drawing;
using omron.contracts;
using System.ComponentModel;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.models;
using omron.common;
using omron.contracts.services;
using Galnelio.Common;
using Galnelio.Interface;
using Galnelio.Interface.Artikel;
using Galnelio.Interface.Elektrik;
using System.Text;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;
using Galnelio.Berechnung.Elektrik;
using Galnelio.Berechnung.Elektrik.Simulation;
using Galnelio.Berechnung;
using Galnelio.PVKennline;
using Galnelio.Artikel;
using slaData = Galnelio.Auslegung.Kombination.Data;
using Galnelio.Artikel.WR;
using Galnelio.Artikel.WR.Data;
using Galnelio.Auslegung;
using Galnelio.Auslegung.Kombination;
using omron.contracts.events;
using Microsoft.Practices.Prism.Events;
using omron.ergebnis.localization;
using System.Windows.Threading;
using Point = System.Windows.Point;
using Size = System.Windows.Size;
using Color = System.Windows.Media.Color;
using Brushes = System.Windows.Media.Brushes;
using ColorConverter = System.Windows.Media.ColorConverter;
using Image = System.Drawing.Image;

namespace omron.ergebnis.services
{
    /// <summary>
    /// Holds per-project state: the design result, the last computed yield and the irradiance
    /// caches derived from them. It is wired to the event aggregator in the constructor, so its
    /// handlers run whenever those events are published.
    /// </summary>
    public class ErgebnisOberflaecheService : IErgebnisOberflaecheService
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IAntwortHelperService m_AntwortHelperService;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IGeneratorOberflaecheService m_GeneratorOberflaecheService;
        private readonly IStandortService m_StandortService;
        private readonly IEventAggregator m_EventAggregator;
        /// <summary>
        /// Design result whose combinations are searched for the optimal wiring. It is null until a
        /// result is set, and is cleared when a null project is loaded.
        /// </summary>
        private DataList m_Ergebnis;
        /// <summary>
        /// Last computed yield. It is replaced by CalcErtrag and by a loaded project, and it is
        /// what the save event writes out.
        /// </summary>
        private IErtrag m_Ertrag;

        /// <summary>
        /// Weather synthesis results per wiring index and then per MPP tracker index. Each list
        /// gets one entry per pass of CalcEinstrahlungen, which recreates the whole dictionary on
        /// every run. An empty dictionary makes CalcErtrag trigger a rebuild.
        /// </summary>
        private Dictionary<int, Dictionary<int, List<IHaeufigkeitenRueckgabe>>> m_ErtragsDaten;
        /// <summary>
        /// Debounce timer, created lazily by startTimer. While it is enabled, a cache rebuild is
        /// still pending.
        /// </summary>
        private System.Timers.Timer m_Timer;
        /// <summary>
        /// Synthesis results keyed by (orientation, tilt) as truncated integers, with 360 stored as
        /// 0. The key is shared by all trackers on the same roof geometry, so each geometry is
        /// synthesised once per rebuild.
        /// </summary>
        private Dictionary<Tuple<int, int>, IHaeufigkeitenRueckgabe> m_WetsynErgebnisse;
        /// <summary>
        /// Held while the caches are rebuilt on the timer's thread and while a yield reads them.
        /// </summary>
        private readonly object m_EinstrahlungenSperre = new object();
        /// <summary>
        /// When set, HasErtrag reports no yield and CalcErtrag rebuilds the caches. CalcErtrag
        /// clears it once it finishes, whether the calculation succeeded or failed.
        /// </summary>
        private bool m_ErtragNeuBerechnen;

        public ErgebnisOberflaecheService(IUnityContainer p_UnityContainer,
                                          IAntwortHelperService p_AntwortHelperService,
                                          IVerwaltungsService p_VerwaltungsService,
                                          IGeneratorOberflaecheService p_GeneratorOberflaecheService,
                                          IStandortService p_StandortService,
                                          IEventAggregator p_EventAggregator)
        {
            m_UnityContainer = p_UnityContainer;
            m_AntwortHelperService = p_AntwortHelperService;
            m_VerwaltungsService = p_VerwaltungsService;
            m_GeneratorOberflaecheService = p_GeneratorOberflaecheService;
            m_StandortService = p_StandortService;
            m_EventAggregator = p_EventAggregator;

            // Subscriptions last as long as the aggregator holds them. Each handler only stores or
            // clears state, or restarts the timer.
            m_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Subscribe(this.AuslegungAbgeschlossen);
            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(this.ProjektGeladen);
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Subscribe(this.ProjektSpeichern);

            // Generator, country and place changes all funnel into startTimer, so a burst of
            // changes within one second causes only one cache rebuild.
            p_EventAggregator.GetEvent<GeneratorChangedEvent>().Subscribe(this.GeneratorChanged);
            p_EventAggregator.GetEvent<LandAuswahlChangedEvent>().Subscribe(this.OnStandortChanged);
            p_EventAggregator.GetEvent<OrtAuswahlChangedEvent>().Subscribe(this.OnStandortChanged);
            p_EventAggregator.GetEvent<ErtragGeladenEvent>().Subscribe(this.ErtragGeladen);
        }

        /// <summary>
        /// Setting true invalidates the current yield until the next CalcErtrag call.
        /// </summary>
        public void SetErtragNeuBerechnen(bool p_NeuBerechnen)
        {
            this.m_ErtragNeuBerechnen = p_NeuBerechnen;
        }

        /// <summary>
        /// Returns whatever the container resolves for the model interface.
        /// </summary>
        public IErgebnisOberflaecheM GetModel()
        {
            return this.m_UnityContainer.Resolve<IErgebnisOberflaecheM>();
        }

        /// <summary>
        /// Stores the design result and answers success. Any exception during that step is wrapped
        /// into a failed answer instead of being thrown.
        /// </summary>
        public IAntwortObjekt SetVerschaltungsErgebnis(DataList p_Ergebnis)
        {
            IAntwortObjekt tempReturn = null;

            try
            {
                m_Ergebnis = p_Ergebnis;

                tempReturn = m_AntwortHelperService.GetAntwortObjekt(true);
            }
            catch (Exception ex)
            {
                tempReturn = m_AntwortHelperService.GetAntwortObjekt<Exception>(false, ex);
            }

            return tempReturn;
        }

        /// <summary>
        /// Success in the answer simply means a design result is present.
        /// </summary>
        public IAntwortObjekt<DataList> GetVerschaltungsErgebnis()
        {
            return this.m_AntwortHelperService.GetAntwortObjekt<DataList>(this.m_Ergebnis != null, this.m_Ergebnis);
        }

        /// <summary>
        /// Renders a diagram for one inverter tracker and array size to a PNG-backed System.Drawing
        /// image of the requested pixel size. DiagrammArt.Leistung draws power over voltage at
        /// three temperatures. DiagrammArt.Strom draws current over voltage at the same
        /// temperatures, plus the inverter's limit box and its rated point. Any other value
        /// produces a chart with axes only.
        /// </summary>
        public IAntwortObjekt<Image> GetDiagramm(DiagrammArt p_Art,
                                                 IWechselrichter p_Wechselrichter,
                                                 IPVModul p_Modul,
                                                 int p_Mpp,
                                                 int p_AnzStraenge,
                                                 int p_AnzModuleProStrang,
                                                 double p_Width,
                                                 double p_Height)
        {
            IAntwortObjekt<Image> tempReturn = null;
            Window diagramWindow = null;

            try
            {
                List<Point> L_PunkteMax = new List<Point>();
                List<Point> L_Punkte25 = new List<Point>();
                List<Point> L_PunkteMin = new List<Point>();
                List<Point> L_Limit = new List<Point>();
                List<Point> L_PuPunkteMax = new List<Point>();
                List<Point> L_PuPunkte25 = new List<Point>();
                List<Point> L_PuPunkteMin = new List<Point>();

                Point L_Rated = new Point();
                Point L_Recommended = new Point();

                // Fills every list and point in one call. The current and power lists share their
                // X values, so the chosen DiagrammArt only decides which Y series gets shown.
                GetDiagrammPunkte(p_Modul, p_Wechselrichter, p_AnzModuleProStrang, p_AnzStraenge, p_Mpp,
                                  ref L_PunkteMax, ref L_Punkte25, ref L_PunkteMin, ref L_Limit,
                                  ref L_PuPunkteMax, ref L_PuPunkte25, ref L_PuPunkteMin,
                                  ref L_Rated, ref L_Recommended);

                IDiagrammService diagrammService = this.m_UnityContainer.Resolve<IDiagrammService>();
                IDiagrammM model = diagrammService.GetModel();

                // The temperature pair labels the max and min series. GetDiagrammPunkte reads the
                // same pair again to compute those curves.
                Tuple<double, double> L_MinMaxTemperatur = this.m_VerwaltungsService.GetMinMaxTemperatur();
                model.TemperaturMin = L_MinMaxTemperatur.Item1;
                model.TemperaturMax = L_MinMaxTemperatur.Item2;

                Infragistics.Windows.Chart.XamChart chart = new Infragistics.Windows.Chart.XamChart();
                object hex = ColorConverter.ConvertFromString("#FF100E0E");
                // If the fixed color string does not convert to a Color, the method returns null
                // rather than a failed answer object. The finally block still runs.
                if (hex == null || !(hex is Color))
                    return null;
                chart.Foreground = new SolidColorBrush((Color)hex);
                chart.Legend = new Infragistics.Windows.Chart.Legend
                {
                    BorderBrush = Brushes.Black,
                    BorderThickness = new Thickness(1),
                    MarginType = Infragistics.Windows.Chart.MarginType.Percent,
                    Margin = new Thickness(68, 30, 2, 25)
                };

                string strUnitX = "V";
                // Axis labels append the unit to the raw number, for example "400V" and "12W", or
                // "12A" for the current diagram.
                string strUnitY = p_Art == DiagrammArt.Leistung ? "W" : "A";

                var axisx = new Infragistics.Windows.Chart.Axis()
                {
                    AxisType = Infragistics.Windows.Chart.AxisType.PrimaryX,
                    Label = new Infragistics.Windows.Chart.Label() { Format = "{0}" + strUnitX }
                };

                var axisy = new Infragistics.Windows.Chart.Axis()
                {
                    AxisType = Infragistics.Windows.Chart.AxisType.PrimaryY,
                    Label = new Infragistics.Windows.Chart.Label() { Format = "{0}" + strUnitY }
                };

                chart.Axes.Add(axisx);
                chart.Axes.Add(axisy);

                ObservableCollection<Point> O_Rated = new ObservableCollection<Point>();
                O_Rated.Add(L_Rated);

                ObservableCollection<Point> O_Recommended = new ObservableCollection<Point>();
                // The limit points are added in reverse. The rectangle built in GetDiagrammPunkte
                // is then drawn from UmppMax at zero current, up and across, and back down to
                // UmppMin.
                for (int i = L_Limit.Count - 1; i >= 0; i--)
                {
                    Point point = L_Limit[i];
                    O_Recommended.Add(point);
                }

                ObservableCollection<Point> O_MaxValue = new ObservableCollection<Point>();
                ObservableCollection<Point> O_25 = new ObservableCollection<Point>();
                ObservableCollection<Point> O_MinValue = new ObservableCollection<Point>();

                List<Point> l_MaxValue;
                List<Point> l_25;
                List<Point> l_MinValue;

                if (p_Art == DiagrammArt.Leistung)
                {
                    l_MaxValue = L_PuPunkteMax;
                    l_MinValue = L_PuPunkteMin;
                    l_25 = L_PuPunkte25;
                }
                else
                {
                    l_MaxValue = L_PunkteMax;
                    l_MinValue = L_PunkteMin;
                    l_25 = L_Punkte25;
                }

                // A ScatterLine connects points in data order. Sorting by voltage keeps each curve
                // from zigzagging when the characteristic comes back ordered by current steps.
                var l_MaxVal = from p_P in l_MaxValue
                               orderby p_P.X
                               select p_P;
                var l_MinVal = from p_P in l_MinValue
                               orderby p_P.X
                               select p_P;
                var l_25Val = from p_P in l_25
                              orderby p_P.X
                              select p_P;

                l_MaxVal.ToList().ForEach(O_MaxValue.Add);
                l_MinVal.ToList().ForEach(O_MinValue.Add);
                l_25Val.ToList().ForEach(O_25.Add);

                var seriesMaxValue = new Infragistics.Windows.Chart.Series
                {
                    Label = string.Format("{0}{1}", model.TemperaturMax.ToString(System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat),"°C"),
                    ChartType = Infragistics.Windows.Chart.ChartType.ScatterLine,
                    StrokeThickness = 1,
                    Fill = Brushes.Orange,
                    DataSource = O_MaxValue,
                    DataMapping = "ValueX = X; ValueY = Y"
                };

                var series25 = new Infragistics.Windows.Chart.Series
                {
                    Label = "25°C",
                    ChartType = Infragistics.Windows.Chart.ChartType.ScatterLine,
                    StrokeThickness = 1,
                    Fill = Brushes.Green,
                    DataSource = O_25,
                    DataMapping = "ValueX = X; ValueY = Y"
                };

                var seriesMinValue = new Infragistics.Windows.Chart.Series
                {
                    Label = string.Format("{0}{1}", model.TemperaturMin.ToString(System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat), "°C"),
                    ChartType = Infragistics.Windows.Chart.ChartType.ScatterLine,
                    StrokeThickness = 1,
                    Fill = Brushes.Blue,
                    DataSource = O_MinValue,
                    DataMapping = "ValueX = X; ValueY = Y"
                };

                if (p_Art == DiagrammArt.Leistung)
                {
                    chart.Series.Add(seriesMaxValue);
                    chart.Series.Add(series25);
                    chart.Series.Add(seriesMinValue);
                }
                else if (p_Art == DiagrammArt.Strom)
                {
                    var seriesRecommended = new Infragistics.Windows.Chart.Series()
                    {
                        Label = omron.ergebnis.localization.Resources.Diagramm_Limit,
                        ChartType = Infragistics.Windows.Chart.ChartType.ScatterLine,
                        StrokeThickness = 1,
                        Fill = Brushes.Red,
                        DataSource = O_Recommended,
                        DataMapping = "ValueX = X; ValueY = Y"
                    };
                    var seriesRated = new Infragistics.Windows.Chart.Series()
                    {
                        Label = omron.ergebnis.localization.Resources.Diagramm_Rated,
                        ChartType = Infragistics.Windows.Chart.ChartType.ScatterPoint,
                        StrokeThickness = 1,
                        Fill = Brushes.Magenta,
                        DataSource = O_Rated,
                        DataMapping = "ValueX = X; ValueY = Y"
                    };

                    chart.Series.Add(seriesMaxValue);
                    chart.Series.Add(series25);
                    chart.Series.Add(seriesMinValue);
                    chart.Series.Add(seriesRecommended);
                    chart.Series.Add(seriesRated);
                }

                // The window is placed at minus its own width and height, which puts it
                // off-screen. It is shown so WPF builds the chart's visual tree before the chart
                // gets measured and arranged explicitly at the target size.
                diagramWindow = new Window
                {
                    Content = chart,
                    Height = p_Height,
                    Width = p_Width,
                    Left = p_Width * -1,
                    Top = p_Height * -1,
                    ShowInTaskbar = false
                };
                diagramWindow.Show();
                Size size = new Size(p_Width, p_Height);
                chart.Measure(size);
                chart.Arrange(new Rect(size));

                // At 96 DPI one device-independent unit equals one pixel, so a 600 by 400 request
                // yields a 600 by 400 pixel bitmap. Fractional sizes are truncated by the int
                // casts.
                RenderTargetBitmap renderBitmap = new RenderTargetBitmap((int)p_Width, (int)p_Height, 96, 96, PixelFormats.Pbgra32);
                renderBitmap.Render(chart);

                PngBitmapEncoder encoder = new PngBitmapEncoder();
                encoder.Frames.Add(BitmapFrame.Create(renderBitmap));

                MemoryStream L_Stream = new MemoryStream();
                encoder.Save(L_Stream);
                // The image is read from the start of the stream and keeps using it, so the stream
                // stays open.
                L_Stream.Position = 0;
                Image L_Image = System.Drawing.Image.FromStream(L_Stream);

                tempReturn = m_AntwortHelperService.GetAntwortObjekt<Image>(true, L_Image);
            }
            catch (Exception ex)
            {
                // Exceptions are logged as warnings through the answer helper and returned as a
                // failed answer, not rethrown.
                tempReturn = m_AntwortHelperService.GetAntwortObjekt<Image>(ex, Microsoft.Practices.Prism.Logging.Category.Warn);
            }
            finally
            {
                // The off-screen window is closed also when rendering or encoding fails.
                if (diagramWindow != null) diagramWindow.Close();
            }

            return tempReturn;
        }

        /// <summary>
        /// Computes the diagram data for one module type, scaled to an array of p_AnzStraenge
        /// strings with p_AnzModuleProStrang modules each. The scaled array is computed at the
        /// configured maximum temperature, at 25 °C and at the minimum temperature. The method also
        /// builds the inverter's operating-window rectangle for tracker p_Mpp and its rated point.
        /// Each curve list is cleared before it is filled, and the results go back through the ref
        /// parameters.
        /// </summary>
        public void GetDiagrammPunkte(IPVModul p_Modul,
                                      IWechselrichter p_Wechselrichter,
                                      double p_AnzModuleProStrang,
                                      double p_AnzStraenge,
                                      int p_Mpp,
                                      ref List<Point> p_PunkteMax, ref List<Point> p_Punkte25, ref List<Point> p_PunkteMin, ref List<Point> p_Limit,
                                      ref List<Point> p_PuPunkteMax, ref List<Point> p_PuPunkte25, ref List<Point> p_PuPunkteMin,
                                      ref Point p_Rated, ref Point p_Recommended)
        {
            // The inverter is matched by comparing the database entry's article number to the
            // passed inverter's article number. Its container values supply the rated voltage and
            // current.
            Wechselrichter WR = m_VerwaltungsService.GetWechselrichterDatenbank().FirstOrDefault(wr => wr.Artikelnummer.ArtikelnummerSolS.Equals(p_Wechselrichter.Artikelnummer));

            double dblSpannung = 585;
            double dblStrom = 6;

            double.TryParse(WR.Container["RatedSpannung"].Value.ToString(), out dblSpannung);
            double.TryParse(WR.Container["RatedStrom"].Value.ToString(), out dblStrom);

            p_Rated.X = dblSpannung;
            p_Rated.Y = dblStrom;

            // Constant values that GetDiagramm does not read.
            p_Recommended.X = 585;
            p_Recommended.Y = 10500;

            IDiagrammService diagramService = this.m_UnityContainer.Resolve<IDiagrammService>();
            IDiagrammM model = diagramService.GetModel();
            Tuple<double, double> values = m_VerwaltungsService.GetMinMaxTemperatur();
            model.TemperaturMin = values.Item1;
            model.TemperaturMax = values.Item2;

            PVModulDaten L_ModulDaten = new PVModulDaten();
            // Module dimensions come in millimetres and PVModulDaten takes metres, so a 1650 mm
            // module length becomes 1.65.
            L_ModulDaten.m_Breite_m = Convert.ToDouble(p_Modul.Breite_mm) / 1000;
            L_ModulDaten.m_Celltechnology = Celltechnology.mono;
            L_ModulDaten.m_Impp_A = Convert.ToDouble(p_Modul.Impp_A);
            L_ModulDaten.m_Isc_A = Convert.ToDouble(p_Modul.Isc_A);
            L_ModulDaten.m_Laenge_m = Convert.ToDouble(p_Modul.Laenge_mm) / 1000;
            L_ModulDaten.m_TK_Impp_AproK = Convert.ToDouble(p_Modul.TK_Impp_AproK);
            L_ModulDaten.m_TK_Umpp_VproK = Convert.ToDouble(p_Modul.TK_Umpp_VproK);
            L_ModulDaten.m_Umpp_V = Convert.ToDouble(p_Modul.Umpp_V);
            L_ModulDaten.m_Uoc_V = Convert.ToDouble(p_Modul.Uoc_V);
            // The cells in series are estimated as open-circuit voltage divided by 0.6, truncated.
            // For example, 37.8 V gives 63 cells.
            L_ModulDaten.m_ZellenInReihe = (int)(Convert.ToDouble(p_Modul.Uoc_V) / 0.6);

            p_Limit.Clear();

            // The four corners run from UmppMin at zero current, up to the tracker's maximum DC
            // input current, across to UmppMax, and back down to zero.
            p_Limit.Add(new Point(Convert.ToDouble(p_Wechselrichter.UmppMin_V), 0));
            p_Limit.Add(new Point(Convert.ToDouble(p_Wechselrichter.UmppMin_V), Convert.ToDouble(p_Wechselrichter.getIdcMax_A(p_Mpp))));
            p_Limit.Add(new Point(Convert.ToDouble(p_Wechselrichter.UmppMax_V), Convert.ToDouble(p_Wechselrichter.getIdcMax_A(p_Mpp))));
            p_Limit.Add(new Point(Convert.ToDouble(p_Wechselrichter.UmppMax_V), 0));

            p_PunkteMax.Clear();
            // The current range is the short-circuit current corrected linearly from 25 °C. For
            // example, Isc 9 A, TK 0.005 A/K and a 70 °C maximum give 9 + 45 × 0.005 = 9.225 A,
            // split into 50 steps. The characteristic is evaluated for those steps, passing 1000
            // and the temperature.
            List<PointF> UvonIMax = ModPVKennlinie.get_U_Von_I(ModPVKennlinie.get_I_Steps(new I_Steps_Uebergabe()
                                                                                          { m_StufenAnzahl = 50,
                                                                                            m_I_max = Convert.ToDouble(p_Modul.Isc_A) + (model.TemperaturMax - 25) * Convert.ToDouble(p_Modul.TK_Isc_AproK)
                                                                                          }),
                                                               1000,
                                                               model.TemperaturMax,
                                                               ModPVKennlinie.getEickerParameter(L_ModulDaten),
                                                               L_ModulDaten);
            foreach (PointF p in UvonIMax)
            {
                // Voltage scales with the modules in series and current with the parallel strings.
                // A module point of (30 V, 8 A) with 10 modules and 2 strings becomes (300 V, 16
                // A), and its power point becomes (300 V, 4800 W).
                double gesamtSpannung = p.X * p_AnzModuleProStrang;
                double gesamtStrom = p.Y * p_AnzStraenge;

                p_PunkteMax.Add(new Point(gesamtSpannung, gesamtStrom));
                p_PuPunkteMax.Add(new Point(gesamtSpannung, gesamtSpannung * gesamtStrom));
            }

            p_Punkte25.Clear();
            // At 25 °C the unadjusted short-circuit current is used, because the temperature
            // correction term is zero there.
            List<PointF> UvonI25 = ModPVKennlinie.get_U_Von_I(ModPVKennlinie.get_I_Steps(new I_Steps_Uebergabe()
                                                                                          { m_StufenAnzahl = 50,
                                                                                            m_I_max = Convert.ToDouble(p_Modul.Isc_A)
                                                                                          }),
                                                               1000,
                                                               25,
                                                               ModPVKennlinie.getEickerParameter(L_ModulDaten),
                                                               L_ModulDaten);
            foreach (PointF p in UvonI25)
            {
                double gesamtSpannung = p.X * p_AnzModuleProStrang;
                double gesamtStrom = p.Y * p_AnzStraenge;

                p_Punkte25.Add(new Point(gesamtSpannung, gesamtStrom));
                p_PuPunkte25.Add(new Point(gesamtSpannung, gesamtSpannung * gesamtStrom));
            }

            p_PunkteMin.Clear();
            // Same as the maximum curve but corrected to the minimum temperature. For a positive
            // coefficient this lowers the current range when the temperature is below 25 °C.
            List<PointF> UvonIMin = ModPVKennlinie.get_U_Von_I(ModPVKennlinie.get_I_Steps(new I_Steps_Uebergabe()
                                                                                         { m_StufenAnzahl = 50,
                                                                                           m_I_max = Convert.ToDouble(p_Modul.Isc_A) + (model.TemperaturMin - 25) * Convert.ToDouble(p_Modul.TK_Isc_AproK)
                                                                                         }),
                                                               1000,
                                                               model.TemperaturMin,
                                                               ModPVKennlinie.getEickerParameter(L_ModulDaten),
                                                               L_ModulDaten);
            foreach (PointF p in UvonIMin)
            {
                double gesamtSpannung = p.X * p_AnzModuleProStrang;
                double gesamtStrom = p.Y * p_AnzStraenge;

                p_PunkteMin.Add(new Point(gesamtSpannung, gesamtStrom));
                p_PuPunkteMin.Add(new Point(gesamtSpannung, gesamtSpannung * gesamtStrom));
            }
        }

        /// <summary>
        /// Replaces the stored design result before selecting from it. Callers therefore change
        /// what later calls to GetOptimaleKombination and CalcEinstrahlungen see.
        /// </summary>
        public slaData GetOptimaleKombination(DataList p_DataList)
        {
            this.SetVerschaltungsErgebnis(p_DataList);
            return this.GetOptimaleKombination();
        }

        /// <summary>
        /// Returns null when there is no result or it holds no combinations.
        /// </summary>
        public slaData GetOptimaleKombination()
        {
            slaData tempReturn = null;

            if (m_Ergebnis != null && m_Ergebnis.getKombinationen() != null && m_Ergebnis.getKombinationen().Count > 0)
            {
                // The chosen combination is the one whose worst imbalance is smallest. Imbalance
                // is the largest minus the smallest AnzModuleProString across a Verschaltung's
                // terminals, and the worst is taken over all Verschaltungen. For example,
                // terminals with 10 and 12 modules give 2, terminals with 11 and 11 give 0, so
                // that combination scores 2. On ties the strict comparison keeps the earlier
                // combination. A combination without Verschaltungen keeps groessteDifferenz at Int32.MinValue and
                // so wins over any other.
                int kleinsteDifferenz = Int32.MaxValue;
                foreach (Data L_Kombi in m_Ergebnis.getKombinationen())
                {
                    int groessteDifferenz = Int32.MinValue;
                    foreach (Verschaltung v in L_Kombi.getVerschaltungen(false))
                    {
                        int maxModuleProString = Int32.MinValue;
                        int minModuleProString = Int32.MaxValue;
                        foreach (Galnelio.Auslegung.Anschlussklemme.Data anschlussKlemme in v.ArrAnschlussklemmen.getAnschlussklemmen())
                        {
                            // Null terminals are ignored for both the maximum and the minimum.
                            if (anschlussKlemme != null && anschlussKlemme.AnzahlModuleProString > maxModuleProString)
                                maxModuleProString = anschlussKlemme.AnzahlModuleProString;
                            if (anschlussKlemme != null && anschlussKlemme.AnzahlModuleProString < minModuleProString)
                                minModuleProString = anschlussKlemme.AnzahlModuleProString;
                        }

                        if (groessteDifferenz < (maxModuleProString - minModuleProString))
                            groessteDifferenz = (maxModuleProString - minModuleProString);
                    }

                    if (kleinsteDifferenz > groessteDifferenz)
                    {
                        kleinsteDifferenz = groessteDifferenz;
                        tempReturn = L_Kombi;
                    }
                }
            }

            return tempReturn;
        }

        /// <summary>
        /// Rebuilds both caches from scratch for the optimal combination of the stored design
        /// result. Every early return leaves them empty, which makes CalcErtrag try again on its
        /// next call. The sequence is: check the prerequisites in order (result, partial
        /// generators, location id, location, raw data, generator location, combinations, optimal
        /// combination); then run weather synthesis once per distinct orientation and tilt used by
        /// a tracker. Callers hold m_EinstrahlungenSperre.
        /// </summary>
        private void CalcEinstrahlungen()
        {
            // New dictionaries are assigned before any check, so a failed rebuild discards the
            // previous results instead of keeping them.
            this.m_ErtragsDaten = new Dictionary<int, Dictionary<int, List<IHaeufigkeitenRueckgabe>>>();
            this.m_WetsynErgebnisse = new Dictionary<Tuple<int, int>, IHaeufigkeitenRueckgabe>();

            IAntwortObjekt<DataList> L_DataList = this.GetVerschaltungsErgebnis();
            if (!L_DataList.Erfolgreich || L_DataList.Daten == null)
                return;

            Dictionary<int, ITeilgenerator> L_Teilgeneratoren = this.m_VerwaltungsService.GetTeilgeneratoren();
            if(L_Teilgeneratoren == null || L_Teilgeneratoren.Count == 0)
                return;

            string L_StandortId = this.m_GeneratorOberflaecheService.LadeStandort();
            if (String.IsNullOrEmpty(L_StandortId))
                return;

            IAntwortObjekt<IStandortM> L_StandortM = this.m_StandortService.GetStandortById(L_StandortId);
            if (!L_StandortM.Erfolgreich || L_StandortM.Daten == null)
                return;

            IAntwortObjekt<IRohdatenM> L_RohdatenM = this.m_StandortService.GetRohdaten(L_StandortM.Daten.RohdatenId);
            if (!L_RohdatenM.Erfolgreich || L_RohdatenM.Daten == null)
                return;

            IGeneratorStandort L_GeneratorStandort = this.m_GeneratorOberflaecheService.LadeGeneratorStandort();
            if (L_GeneratorStandort == null)
                return;

            List<slaData> L_Kombinationen = L_DataList.Daten.getKombinationen();
            if (L_Kombinationen == null || L_Kombinationen.Count == 0)
                return;

            IWetterdatenSyntheseService L_Wetsynservice = this.m_UnityContainer.Resolve<IWetterdatenSyntheseService>();

            slaData L_Kombi = this.GetOptimaleKombination();
            if (L_Kombi == null)
                return;

            List<Verschaltung> L_Verschaltungen = L_Kombi.getVerschaltungen(false);

            if (L_Verschaltungen == null)
                return;

            // Scales all raw irradiance values so their total shifts by the location's adjustment.
            // For example, an adjustment of 50 on raw values summing to 1000 gives a factor of
            // 1.05, and every value is multiplied by it in the synthesis input.
            double einstrahlungsFaktor = 1 + (L_GeneratorStandort.EinstrahlungsAnpassung / L_RohdatenM.Daten.Einstrahlungen.Sum(p_Kvp => p_Kvp.Value));
             
            for (int iVerschaltung = 0; iVerschaltung < L_Verschaltungen.Count; iVerschaltung++)
            {
                Verschaltung tempLoopVar_V = L_Verschaltungen[iVerschaltung];
                for (int iMppTracker = 0; iMppTracker < tempLoopVar_V.Wechselrichter.AnzahlMppTracker; iMppTracker++)
                {
                    int L_NeigungTeilgenerator = tempLoopVar_V.getDachVonMPPT(iMppTracker);
                    // A tracker's roof number selects the partial generator with the same
                    // dictionary key. Keys are unique, so at most one entry matches. Without a
                    // match, Value is null and the tracker gets no cache entry.
                    ITeilgenerator L_Teilgenerator = L_Teilgeneratoren.SingleOrDefault(p_Teilgenerator => p_Teilgenerator.Key == L_NeigungTeilgenerator).Value;

                    if (L_Teilgenerator != null)
                    {
                        int L_Ausrichtung = (int)L_Teilgenerator.Ausrichtung;
                        // 360° and 0° are the same direction. Mapping 360 to 0 keeps them under
                        // one cache key, and CalcErtrag applies the same mapping for its lookup.
                        if (L_Ausrichtung == 360)
                            L_Ausrichtung = 0;

                        int L_Neigung = (int)L_Teilgenerator.Neigung;

                        // A fresh result object is resolved for every tracker. When the geometry
                        // is already cached, it is replaced by the cached one, so trackers sharing
                        // a geometry share one result instance.
                        IHaeufigkeitenRueckgabe L_HaeufigkeitenRueckgabe = this.m_UnityContainer.Resolve<IHaeufigkeitenRueckgabe>();

                        if (this.m_WetsynErgebnisse.Count(p_Kvp => p_Kvp.Key.Item1 == L_Ausrichtung && p_Kvp.Key.Item2 == L_Neigung) == 0)
                        {
                            IHaeufigkeitenUebergabe L_HaeufigkeitenUebergabe = this.m_UnityContainer.Resolve<IHaeufigkeitenUebergabe>();
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter = this.m_UnityContainer.Resolve<Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenParameter>();
                            L_HaeufigkeitenUebergabe.Rohdaten = this.m_UnityContainer.Resolve<Galnelio.WetterdatenSynthese.Interface.IRohdaten>();
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Albedo = 0.2;
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Ausrichtung = L_Teilgenerator.Ausrichtung;
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull = L_RohdatenM.Daten.HNN;
                            // Fixed synthesis inputs: albedo 0.2, the 1230 cap on irradiance and a
                            // random seed of 1. The fixed seed makes repeated rebuilds for the
                            // same inputs reproducible. Zone numbers and the time zone are parsed
                            // from strings, and a parse failure throws to the caller.
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung = 1230;
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Neigung = L_Teilgenerator.Neigung;
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Temperaturzone = Int32.Parse(L_RohdatenM.Daten.Temperaturzone);
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Truebungszone = new Galnelio.WetterdatenSynthese.Truebungszone(Int32.Parse(L_RohdatenM.Daten.Truebungszone));
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Zeitzone = Double.Parse(L_RohdatenM.Daten.Zeitzone);
                            L_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Zufallszahleninitialisierung = 1;
                            L_HaeufigkeitenUebergabe.Rohdaten.Breitengrad = L_RohdatenM.Daten.Breitengrad;
                            L_HaeufigkeitenUebergabe.Rohdaten.Einstrahlungsdaten = L_RohdatenM.Daten.Einstrahlungen.Select(p_Kvp => p_Kvp.Value * einstrahlungsFaktor).ToArray();
                            L_HaeufigkeitenUebergabe.Rohdaten.Laengengrad = L_RohdatenM.Daten.Laengengrad;
                            L_HaeufigkeitenUebergabe.Rohdaten.Temperaturwerte = L_RohdatenM.Daten.Temperaturen.Select(p_Kvp => p_Kvp.Value).ToArray();

                            // The output arrays start empty. The service fills the injected object
                            // in place, which is why the object is injected before
                            // CalcEinstrahlung runs and is stored afterwards.
                            L_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit = new int[0];
                            L_HaeufigkeitenRueckgabe.Temperatur = new double[0];

                            L_Wetsynservice.Inject(L_HaeufigkeitenRueckgabe);
                            L_Wetsynservice.CalcEinstrahlung(L_HaeufigkeitenUebergabe, Galnelio.WetterdatenSynthese.enums.EinstrahlungsdatenAufloesung.Stunden,
                                                             Galnelio.WetterdatenSynthese.enums.EinstrahlungsdatenDarstellung.Haeufigkeit);

                            // This check repeats the count test above. The add happens only when
                            // the key is still absent.
                            if (!this.m_WetsynErgebnisse.ContainsKey(new Tuple<int, int>(L_Ausrichtung, L_Neigung)))
                            {
                                this.m_WetsynErgebnisse.Add(new Tuple<int, int>(L_Ausrichtung, L_Neigung),
                                                            L_HaeufigkeitenRueckgabe);
                            }
                        }
                        else
                        {
                            KeyValuePair<Tuple<int, int>, IHaeufigkeitenRueckgabe> L_Kvp = m_WetsynErgebnisse.SingleOrDefault(p_Kvp => p_Kvp.Key.Item1 == L_Ausrichtung && p_Kvp.Key.Item2 == L_Neigung);
                            if (L_Kvp.Value != null) L_HaeufigkeitenRueckgabe = L_Kvp.Value;
                        }

                        // The inner dictionaries and lists are created on first use. A tracker
                        // gets one entry here for each time it is visited, keyed by the wiring's
                        // position in the optimal combination.
                        if (!this.m_ErtragsDaten.ContainsKey(iVerschaltung))
                        {
                            this.m_ErtragsDaten.Add(iVerschaltung, new Dictionary<int, List<IHaeufigkeitenRueckgabe>>());
                        }
                        if (!this.m_ErtragsDaten[iVerschaltung].ContainsKey(iMppTracker))
                        {
                            this.m_ErtragsDaten[iVerschaltung].Add(iMppTracker, new List<IHaeufigkeitenRueckgabe>());
                        }

                        this.m_ErtragsDaten[iVerschaltung][iMppTracker].Add(L_HaeufigkeitenRueckgabe);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the saved design if one exists, otherwise the optimal combination of the current
        /// result. That may be null, in which case a failed answer comes back.
        /// </summary>
        public IAntwortObjekt<IErtrag> CalcErtrag()
        {
            var L_Auslegung = m_VerwaltungsService.LadeAuslegung();

            if (L_Auslegung == null)
            {
                L_Auslegung = GetOptimaleKombination();
            }

            return CalcErtrag(L_Auslegung);
        }

        /// <summary>
        /// Computes the yield of p_Kombination under the cache lock and stores it in m_Ertrag. Each
        /// distinct wiring runs the yield model once, and its result is then repeated for each time
        /// the wiring occurs. A null combination leaves the pre-built failed answer in place,
        /// though m_Ertrag has already been reset to an empty yield.
        /// </summary>
        public IAntwortObjekt<IErtrag> CalcErtrag(slaData p_Kombination)
        {
            IAntwortObjekt<IErtrag> tempReturn = this.m_AntwortHelperService.GetAntwortObjekt<IErtrag>(false, null);

            // Shares the lock with TimerElapsed, so a background rebuild cannot swap the
            // dictionaries while the loop below reads them.
            System.Threading.Monitor.Enter(this.m_EinstrahlungenSperre);
            try
            {
                // A running timer means a rebuild is still pending. Doing it now, and stopping the
                // timer, makes this calculation use the latest generator and location instead of
                // stale caches.
                if (this.m_Timer != null && this.m_Timer.Enabled)
                {
                    this.m_Timer.Stop();

                    this.CalcEinstrahlungen();
                }

                if (this.m_ErtragsDaten == null || this.m_ErtragsDaten.Count == 0 || this.m_ErtragNeuBerechnen)
                {
                    this.CalcEinstrahlungen();
                }

                IGeneratorStandort L_GeneratorStandort = this.m_VerwaltungsService.LadeGeneratorStandort();

                this.m_Ertrag = this.m_UnityContainer.Resolve<IErtrag>();
                this.m_Ertrag.Gesamtertrag = 0;
                this.m_Ertrag.VerschaltungsErtraege = new List<IVerschaltungsErtrag>();

                slaData L_wrOptimal = p_Kombination;
                if (L_wrOptimal != null)
                {
                    List<Verschaltung> L_Verschaltung = L_wrOptimal.getVerschaltungen(false);

                    for (int iVerschaltung = 0; iVerschaltung < L_Verschaltung.Count; iVerschaltung++)
                    {
                        // Wirings that occur zero times add no yield entries and skip the costly
                        // model call.
                        if (L_wrOptimal.m_listVerschaltungenWieOft[iVerschaltung] == 0)
                            continue;

                        Verschaltung L_VErschaltung = L_Verschaltung[iVerschaltung];
                        List<string> L_VerschaltungStrings = new List<string>();
                        List<double> L_WRIdc = new List<double>();
                        List<IPVModul> L_PVModuls = new List<IPVModul>();

                        // The inverter is looked up by article number. First() throws when nothing
                        // matches, and the as-cast yields null for another type; both cases end in
                        // the catch below.
                        VerschaltungsWechselrichter verWR = m_VerwaltungsService.GetAuslegungsWechselrichter(new string[] { L_VErschaltung.Wechselrichter.Artikelnummer }.ToList()).First() as VerschaltungsWechselrichter;
                        string note = string.Empty;

                        List<string> wkstrings = new List<string>();
                        // Each efficiency curve is encoded as its input voltage followed by x|y
                        // pairs, separated by semicolons. For example, 400 V with points (0.1, 95)
                        // and (0.5, 97) becomes "400;0.1|95;0.5|97". The trim removes the trailing
                        // separator. Numbers are formatted with the current culture.
                        verWR.Wirkungsgradkurven.ToList().ForEach(p_Wk =>
                        {
                            StringBuilder sb = new StringBuilder();
                            sb.AppendFormat("{0};", p_Wk.UEingang.Wert);
                            p_Wk.Punkte.ToList().ForEach(p_P =>
                            {
                                sb.AppendFormat("{0}|{1};", p_P.x, p_P.y);
                            });
                            wkstrings.Add(sb.ToString().Trim(';'));
                        });


                        var strahlungen = new List<int[]>();
                        var temperaturen = new List<double[]>();

                        for (int j = 0; j < L_VErschaltung.Wechselrichter.AnzahlMppTracker; j++)
                        {
                            // Per tracker the wiring is passed as "strings;modules per string",
                            // for example "2;10" for two strings of ten modules. The current
                            // limits, modules and weather arrays are collected in the same tracker
                            // order.
                            L_VerschaltungStrings.Add(string.Format("{0};{1}", L_VErschaltung.getAnzahlStraengeAnMPPT(j), L_VErschaltung.getAnzahlModuleProStrangAnMPPT(j)));
                            L_WRIdc.Add((double)L_VErschaltung.Wechselrichter.getIdcMax_A(j));
                            L_PVModuls.Add(L_VErschaltung.getPVModulAnMPPT(j));

                            int ausrichtung = (int)L_VErschaltung.getAusrichtungAnMPPT(j);
                            if (ausrichtung == 360)
                                ausrichtung = 0;
                            int neigung = (int)L_VErschaltung.getNeigungAnMPPT(j);

                            // A geometry missing from the cache triggers a full rebuild. If it is
                            // still absent afterwards, the indexer throws KeyNotFoundException,
                            // and the whole calculation returns a failed answer.
                            if (!this.m_WetsynErgebnisse.ContainsKey(new Tuple<int, int>(ausrichtung, neigung))) 
                            { 
                                this.CalcEinstrahlungen();
                            }
                            strahlungen.Add(this.m_WetsynErgebnisse[new Tuple<int, int>(ausrichtung, neigung)].Einstrahlungshaeufigkeit);
                            temperaturen.Add(this.m_WetsynErgebnisse[new Tuple<int, int>(ausrichtung, neigung)].Temperatur);
                        }

                        // Returns one yield value per tracker. The sum over trackers is the
                        // wiring's yield, and each tracker's value feeds its own performance ratio
                        // below. The numeric literals and the flag are passed as fixed model
                        // settings.
                        double[] L_ErtragExemplar = Ertrag.getErtrag_Double(strahlungen, temperaturen, generatroInstallation.Installation1, L_VerschaltungStrings.ToArray(),
                                                                                (double)L_VErschaltung.Wechselrichter.PdcNenn_W,
                                                                                (double)L_VErschaltung.Wechselrichter.PpvMax_W,
                                                                                (double)L_VErschaltung.Wechselrichter.PacNenn_VA,
                                                                                wkstrings.ToArray(),
                                                                                (double)L_VErschaltung.Wechselrichter.EtaMax_Absolute * 100,
                                                                                (double)L_VErschaltung.Wechselrichter.EtaEuro_Absolute * 100,
                                                                                (double)L_VErschaltung.Wechselrichter.UmppMin_V,
                                                                                (double)L_VErschaltung.Wechselrichter.UmppMax_V,
                                                                                L_WRIdc.ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.Umpp_V).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.Uoc_V).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.Impp_A).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.Isc_A).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.TK_Umpp_VproK).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.TK_Uoc_VproK).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.TK_Impp_AproK).ToArray(),
                                                                                L_PVModuls.Select(p_M => (double)p_M.TK_Isc_AproK).ToArray(),
                                                                                Celltechnology.mono, 0.02, 0.02, 0.02, 0.15, 60, (double)L_VErschaltung.Wechselrichter.PacMax_VA,
                                                                                L_GeneratorStandort.CosPhi, ref note, false);

                        // Adds one identical entry per occurrence. A wiring used 3 times with
                        // tracker yields 1200 and 800 adds three entries of 2000 each.
                        for (int i = 0; i < L_wrOptimal.m_listVerschaltungenWieOft[iVerschaltung]; i++)
                        {
                            IVerschaltungsErtrag L_Ve = m_UnityContainer.Resolve<IVerschaltungsErtrag>();

                            L_Ve.Index = iVerschaltung;

                            L_Ve.Ertrag = L_ErtragExemplar.Sum();

                            double L_PR = 0;
                            for (var mppt = 0; mppt < L_VErschaltung.Wechselrichter.AnzahlMppTracker; mppt++)
                            {
                                var tempStrahlungen = strahlungen[mppt];

                                // The tracker yield is multiplied by 1000 before the ratio is
                                // computed against that tracker's irradiance, module count,
                                // efficiency and module area.
                                L_PR += (double)Performanceratio.getPerformanceRatio((Decimal)L_ErtragExemplar[mppt] * new Decimal(1000),
                                                                                               ref tempStrahlungen,
                                                                                               L_VErschaltung.getAnzahlModuleProStrangAnMPPT(mppt) * L_VErschaltung.getAnzahlStraengeAnMPPT(mppt),
                                                                                               L_VErschaltung.getPVModulAnMPPT(mppt).ETA_STC_absolut,
                                                                                               L_VErschaltung.getPVModulAnMPPT(mppt).Laenge_mm,
                                                                                               L_VErschaltung.getPVModulAnMPPT(mppt).Breite_mm,
                                                                                               new Decimal(60));
                            }

                            // The wiring's ratio is the plain mean over its trackers, not weighted
                            // by tracker size. Ratios of 0.80 and 0.84 give 0.82.
                            L_Ve.PerformanceRatio = L_PR / L_VErschaltung.Wechselrichter.AnzahlMppTracker;

                            // The total PV power is divided by 1000 before storing.
                            L_Ve.ACGesamtleistung = L_VErschaltung.getGesamtPVLeistung_W(true) / 1000;

                            m_Ertrag.VerschaltungsErtraege.Add(L_Ve);
                        }

                        // This matches the repeated entries above. For the example wiring the
                        // total grows by 2000 × 3 = 6000.
                        m_Ertrag.Gesamtertrag += L_ErtragExemplar.Sum() * L_wrOptimal.m_listVerschaltungenWieOft[iVerschaltung];
                    }

                    // The overall ratio is the plain mean over all entries, so a wiring used three
                    // times counts three times. With no entries this is 0/0, which is NaN for
                    // double.
                    m_Ertrag.PerformanceRatio = m_Ertrag.VerschaltungsErtraege.Select(p_Ve => p_Ve.PerformanceRatio).Sum() / (m_Ertrag.VerschaltungsErtraege.Count);
                    tempReturn = this.m_AntwortHelperService.GetAntwortObjekt(true, m_Ertrag);
                }
            }
            catch (Exception ex)
            {
                tempReturn = this.m_AntwortHelperService.GetAntwortObjekt<IErtrag>(ex, Microsoft.Practices.Prism.Logging.Category.Warn);
            }
            finally
            {
                System.Threading.Monitor.Exit(this.m_EinstrahlungenSperre);
            }

            // Cleared outside the lock and even after a failure, so a failed calculation does not
            // trigger another forced rebuild on the next call.
            this.m_ErtragNeuBerechnen = false;

            return tempReturn;
        }

        /// <summary>
        /// Success follows HasErtrag, but the current m_Ertrag is returned as data in either case.
        /// </summary>
        public IAntwortObjekt<IErtrag> GetErtag()
        {
            return this.m_AntwortHelperService.GetAntwortObjekt<IErtrag>(this.HasErtrag(), this.m_Ertrag);
        }

        /// <summary>
        /// A yield counts as present only when no recalculation is pending and at least one wiring
        /// entry exists.
        /// </summary>
        public bool HasErtrag()
        {
            if (this.m_ErtragNeuBerechnen)
                return false;

            return this.m_Ertrag != null && this.m_Ertrag.VerschaltungsErtraege != null && this.m_Ertrag.VerschaltungsErtraege.Count > 0;
        }

        /// <summary>
        /// The event payload is ignored. Any generator change only schedules a cache rebuild.
        /// </summary>
        private void GeneratorChanged(Tuple<int, int, string, double, double> p_Daten)
        {
            this.startTimer();
        }

        /// <summary>
        /// Restarting the timer on each call pushes the rebuild one second past the last change.
        /// The handler is attached once, when the timer is created.
        /// </summary>
        private void startTimer()
        {
            if (this.m_Timer == null)
            {
                this.m_Timer = new System.Timers.Timer(1000);
                this.m_Timer.Elapsed += new System.Timers.ElapsedEventHandler(this.TimerElapsed);
            }

            if (this.m_Timer.Enabled)
                this.m_Timer.Stop();

            this.m_Timer.Start();
        }

        private void OnStandortChanged(string p_Standort)
        {
            this.startTimer();
        }

        /// <summary>
        /// Runs on a thread-pool thread. Stopping first prevents a repeat tick, and it lets
        /// CalcErtrag see that no rebuild is pending. The lock keeps this rebuild from overlapping
        /// with a running yield calculation.
        /// </summary>
        private void TimerElapsed(object p_Sender, System.Timers.ElapsedEventArgs p_E)
        {
            this.m_Timer.Stop();
            lock (this.m_EinstrahlungenSperre)
            {
                this.CalcEinstrahlungen();
            }
        }

        /// <summary>
        /// A finished design replaces the stored result. The caches are not rebuilt here; that
        /// happens on the next CalcErtrag call with an empty cache, a pending timer or the
        /// recalculation flag.
        /// </summary>
        private void AuslegungAbgeschlossen(DataList p_Ergebnis)
        {
            SetVerschaltungsErgebnis(p_Ergebnis);
        }

        /// <summary>
        /// Rebuilds the stored result as a single-combination list holding the project's
        /// combination, so GetOptimaleKombination returns that combination. The stored yield is
        /// loaded alongside it.
        /// </summary>
        private void ErtragGeladen(IProjekt p_Projekt)
        {
            if (p_Projekt != null)
            {
                m_Ergebnis = new DataList();

                m_Ertrag = m_VerwaltungsService.LadeErtrag();
                m_Ergebnis.addKombination(p_Projekt.Kombination);
            }
        }

        /// <summary>
        /// Only a null project resets the result and the yield. Loading a real project leaves them
        /// to ErtragGeladen.
        /// </summary>
        private void ProjektGeladen(IProjekt p_Projekt)
        {
            if (p_Projekt == null)
            {
                m_Ergebnis = null;
                m_Ertrag = null;
            }
        }

        /// <summary>
        /// Saves whatever yield is current, which may be null when none was computed or loaded.
        /// </summary>
        private void ProjektSpeichern(object p_Payload)
        {
            this.m_VerwaltungsService.SpeichereErtrag(this.m_Ertrag);
        }
    }
}
