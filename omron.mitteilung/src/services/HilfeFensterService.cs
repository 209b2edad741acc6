/*
 * Builds the help panel and its content for three pages of the application. Each of three
 * navigation events, delivered through the Prism event aggregator, triggers a handler that
 * publishes a clear event. The handler then builds that page's styled headings, body lines and
 * spacers through the Construct methods, wraps them in one multi-message view model and publishes
 * it as an add event. The window itself is resolved from the Unity container once in InitWindow
 * and parked off screen. After that it is only shown or hidden: ToggleVisibility flips between the
 * two and stores the outcome in m_WindowShown, which WindowClosing also resets when the user
 * closes the window. Each Construct method wraps either its view model or a caught exception in an
 * answer object from the helper service, so failures come back as warning-level results rather
 * than thrown exceptions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Resources;
using System.Windows;
using System.Windows.Media;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.services;
using omron.contracts.events;
using omron.contracts.viewmodels;
using omron.mitteilung.localization;
using omron.mitteilung.views;
using Resources = omron.mitteilung.localization.Resources;

namespace omron.mitteilung.services
{
  /// <summary>
  /// Expects to be built by the container so its three dependencies are injected. InitWindow must
  /// run before ToggleVisibility can make the window appear. The help content, however, is produced
  /// from navigation events whether or not the window exists.
  /// </summary>
  public class HilfeFensterService : IHilfeFensterService
  {
    /// <summary>
    /// Left margin, in device-independent units, for body lines under a heading. Headings keep the
    /// zero margin that ConstructNachricht uses by default.
    /// </summary>
    private const int c_IndentLvl1 = 15;
    /// <summary>
    /// Left margin for nested sub-points, 10 units deeper than c_IndentLvl1. For example,
    /// PhaseUnbalanceObservedText003 to 005 sit at 25, while 001, 002 and 006 of the same section
    /// sit at 15.
    /// </summary>
    private const int c_IndentLvl2 = 25;
    private readonly IUnityContainer m_UnityContainer;
    private readonly IAntwortHelperService m_AntwortHelperService;
    private readonly IEventAggregator m_EventAggregator;
    /// <summary>
    /// Visibility as this service last recorded it. It is true after a successful ShowWindow and
    /// false after a successful HideWindow or a user close handled in WindowClosing. It starts
    /// false, so the first toggle tries to show.
    /// </summary>
    private bool m_WindowShown;
    /// <summary>
    /// Null until InitWindow runs. From then on the same instance is reused for every show and
    /// hide, because WindowClosing cancels every close.
    /// </summary>
    private HilfeFensterV m_Window;

    /// <summary>
    /// Subscriptions are made here, so navigation produces help content as soon as the service
    /// exists, even before InitWindow. The three handlers only build view models and publish
    /// events; they never touch m_Window.
    /// </summary>
    public HilfeFensterService(IUnityContainer p_UnityContainer, IAntwortHelperService p_AntwortHelperService, IEventAggregator p_EventAggregator)
    {
      // The container and the helper service are kept for every later Construct call. The
      // aggregator is used both for the subscriptions below and for publishing add and clear
      // events.
      m_UnityContainer = p_UnityContainer;
      m_AntwortHelperService = p_AntwortHelperService;
      m_EventAggregator = p_EventAggregator;

      //  Subscribe to the generator page navigated event.
      m_EventAggregator.GetEvent<NavigatedToGeneratorOberflaecheEvent>().Subscribe(OnNavigatedToGenerator);

      //  Subscribe to the inverter page navigated event.
      m_EventAggregator.GetEvent<NavigatedToWechselrichterOberflaecheEvent>().Subscribe(OnNavigatedToWechselrichter);

      //  Subscribe to the results page navigated event.
      m_EventAggregator.GetEvent<NavigatedToErgebnisOverflaecheEvent>().Subscribe(OnNavigatedToErgebnis);
    }

    /// <summary>
    /// Passes the message to subscribers of AddHilfeNachrichtEvent. This service keeps no copy, so
    /// what ends up displayed depends on whoever handles that event.
    /// </summary>
    public void AddNachricht(IHilfeNachricht p_HilfeNachricht)
    {
      m_EventAggregator
        .GetEvent<AddHilfeNachrichtEvent>()
        .Publish(p_HilfeNachricht);
    }

    /// <summary>
    /// With the flag false, ShowWindow runs and returns true on success or false if it threw, so a
    /// failed show leaves the flag false. With the flag true, HideWindow returns false on success
    /// or true if hiding threw, so a failed hide keeps the window counted as shown.
    /// </summary>
    public void ToggleVisibility()
    {
      m_WindowShown = m_WindowShown ? HideWindow() : ShowWindow();
    }

    /// <summary>
    /// Must run after Application.Current.MainWindow exists, because its icon is copied below.
    /// There is no try block here, so a missing main window throws straight to the caller.
    /// </summary>
    public void InitWindow()
    {
      // Resolving through the container lets the window's own constructor dependencies be
      // injected.
      m_Window = m_UnityContainer.Resolve<HilfeFensterV>();
      // Hooked before the first Show, so any close by the user from then on is turned into a hide.
      m_Window.Closing += WindowClosing;
      // A 50 by 50 window at (-50, -50) lies entirely off screen, so the Show and Hide below
      // happen without anything visible. ShowWindow later sets the real size and position.
      m_Window.Height = 50;
      m_Window.Width = 50;
      m_Window.Left = -50;
      m_Window.Top = -50;
      // Copies the main window's icon so the help window shows the same one.
      m_Window.Icon = Application.Current.MainWindow.Icon;

      // Showing once and hiding straight away makes WPF create the native window and load its
      // content now. The first real ShowWindow then only resizes, moves and shows an already built
      // window.
      m_Window.Show();
      m_Window.Hide();
    }

    /// <summary>
    /// Publishes with a null payload. The event carries no data, so subscribers can act only on its
    /// arrival.
    /// </summary>
    public void Clear()
    {
      m_EventAggregator
        .GetEvent<ClearHilfeNachrichtenEvent>()
        .Publish(null);
    }

    /// <summary>
    /// Builds one styled text line whose text is identified by p_TextKey. Only the resource manager
    /// and the foreground are optional in effect: when they are null, the view model keeps its own
    /// values. Font size, alignment, wrapping, weight and margin are always written, so the
    /// defaults here (12, Left, Wrap, a default FontWeight struct, a zero Thickness) replace
    /// whatever the view model held.
    /// </summary>
    public IAntwortObjekt<IHilfeNachrichtVm> ConstructNachricht(string p_TextKey, ResourceManager p_ResourceManager = null, double p_FontSize = 12, TextAlignment p_TextAlignment = TextAlignment.Left, TextWrapping p_TextWrapping = TextWrapping.Wrap, Brush p_Foreground = null, FontWeight p_FontWeight = new FontWeight(), Thickness p_Margin = new Thickness())
    {
      IAntwortObjekt<IHilfeNachrichtVm> res = null;

      try
      {
        // Any exception from resolution or from a property setter lands in the catch, and the
        // partly filled view model is dropped.
        IHilfeNachrichtVm hilfeNachricht = m_UnityContainer.Resolve<IHilfeNachrichtVm>();
        hilfeNachricht.TextKey = p_TextKey;
        // Every call in this class passes the localization Resources manager explicitly, so the
        // null branch is taken only by outside callers.
        if (p_ResourceManager != null) hilfeNachricht.ResourceManager = p_ResourceManager;
        hilfeNachricht.FontSize = p_FontSize;
        hilfeNachricht.TextAlignment = p_TextAlignment;
        hilfeNachricht.TextWrapping = p_TextWrapping;
        hilfeNachricht.FontWeight = p_FontWeight;
        // Null keeps the view model's own foreground. The handlers below always pass either Blue,
        // Grey or Red.
        if (p_Foreground != null) hilfeNachricht.Foreground = p_Foreground;
        hilfeNachricht.Margin = p_Margin;

        // The true flag marks success, and the view model travels in the answer's Daten property,
        // which the navigation handlers read directly.
        res = m_AntwortHelperService.GetAntwortObjekt(true, hilfeNachricht);
      }
      catch (Exception ex)
      {
        // Reported at Warn category. A failed resolution or setter therefore yields a failed
        // answer instead of an exception for the caller.
        res = m_AntwortHelperService.GetAntwortObjekt<IHilfeNachrichtVm>(ex, Category.Warn);
      }
      return res;
    }

    /// <summary>
    /// Pairs an already built header and content, for example two results of ConstructNachricht,
    /// into one extended message. Neither argument is checked for null; both are stored as given.
    /// </summary>
    public IAntwortObjekt<IExtendedHilfeNachrichtVm> ConstructExtendedNachricht(IHilfeNachrichtVm p_Header, IHilfeNachrichtVm p_Content, string p_Icon = "")
    {
      IAntwortObjekt<IExtendedHilfeNachrichtVm> res = null;

      try
      {
        // Same pattern as ConstructNachricht: resolve, fill, wrap; any exception becomes a warning
        // answer.
        IExtendedHilfeNachrichtVm hilfeNachricht = m_UnityContainer.Resolve<IExtendedHilfeNachrichtVm>();
        hilfeNachricht.Header = p_Header;
        hilfeNachricht.Content = p_Content;
        // A null or empty p_Icon, including the default empty string, leaves the view model's own
        // Icon unchanged.
        if (!string.IsNullOrEmpty(p_Icon)) hilfeNachricht.Icon = p_Icon;

        res = m_AntwortHelperService.GetAntwortObjekt(true, hilfeNachricht);
      }
      catch (Exception ex)
      {
        // Warn category, as in the other Construct methods, so callers handle every Construct
        // failure in one way.
        res = m_AntwortHelperService.GetAntwortObjekt<IExtendedHilfeNachrichtVm>(ex, Category.Warn);
      }
      return res;
    }

    /// <summary>
    /// Builds a blank separator whose only setting is p_FontSize. Every handler below passes 12,
    /// the same size used for all text lines.
    /// </summary>
    public IAntwortObjekt<ISpacerHilfeNachrichtVm> ConstructSpacerNachricht(double p_FontSize = 12)
    {
      IAntwortObjekt<ISpacerHilfeNachrichtVm> res = null;
      try
      {
        // Resolution and the single setter share one try block, so either failing gives a warning
        // answer.
        ISpacerHilfeNachrichtVm hilfeNachricht = m_UnityContainer.Resolve<ISpacerHilfeNachrichtVm>();
        hilfeNachricht.FontSize = p_FontSize;

        res = m_AntwortHelperService.GetAntwortObjekt(true, hilfeNachricht);
      }
      catch (Exception ex)
      {
        res = m_AntwortHelperService.GetAntwortObjekt<ISpacerHilfeNachrichtVm>(ex, Category.Warn);
      }
      return res;
    }

    /// <summary>
    /// Groups many messages into one, so a page's whole help arrives in a single AddNachricht call
    /// rather than dozens.
    /// </summary>
    public IAntwortObjekt<IMultiHilfeNachrichtVm>  ConstructMultiHilfeNachricht(IEnumerable<IHilfeNachricht> p_Nachrichten)
    {
      IAntwortObjekt<IMultiHilfeNachrichtVm> res = null;

      try
      {
        IMultiHilfeNachrichtVm nachricht = m_UnityContainer.Resolve<IMultiHilfeNachrichtVm>();
        // ToList copies the sequence first, so a lazy input is enumerated once. Items are appended
        // in input order, and duplicates are kept. A null p_Nachrichten makes ToList throw
        // ArgumentNullException, which the catch turns into a warning answer.
        p_Nachrichten.ToList().ForEach(p_N => nachricht.Nachrichten.Add(p_N));

        res = m_AntwortHelperService.GetAntwortObjekt(true, nachricht);
      }
      catch (Exception ex)
      {
        // The returned answer then carries the exception instead of a multi-message view model.
        res = m_AntwortHelperService.GetAntwortObjekt<IMultiHilfeNachrichtVm>(ex, Category.Warn);
      }
      return res;
    }

    /// <summary>
    /// Returns the new flag value for ToggleVisibility: true when the window is now shown, false
    /// when showing failed.
    /// </summary>
    private bool ShowWindow()
    {
      // Already shown: report true without touching the window or its position.
      if (m_WindowShown) return true;
      try
      {
        // Size and position are read from the main window on every show, so the panel follows the
        // main window's current height and top-left corner. With the main window at (100, 80) and
        // 700 high, the panel becomes 500 by 700 at (100, 80), lying over the main window's left
        // part.
        m_Window.Width = 500;
        m_Window.Height = Application.Current.MainWindow.ActualHeight;
        m_Window.Left = Application.Current.MainWindow.Left;
        m_Window.Top = Application.Current.MainWindow.Top;
        // Show comes after sizing and positioning, so the window appears directly in its final
        // place.
        m_Window.Show();
      }
      catch
      {
        // Any failure is swallowed and reported as not shown, for example m_Window still being
        // null because InitWindow never ran, or the main window being absent.
        return false;
      }
      return true;
    }

    /// <summary>
    /// Cancelling the close keeps the window instance alive. A closed WPF window cannot be shown
    /// again, so without this the next ShowWindow would throw and return false.
    /// </summary>
    private void WindowClosing(object p_Sender, System.ComponentModel.CancelEventArgs p_E)
    {
      p_E.Cancel = true;
      m_Window.Hide();
      // Keeps the flag in step with the user's close, so the next toggle shows rather than hides.
      m_WindowShown = false;
    }

    /// <summary>
    /// Mirrors ShowWindow with inverted results: false means the window is now hidden, and true
    /// means it still counts as shown.
    /// </summary>
    private bool HideWindow()
    {
      // Already hidden: report false without touching m_Window. This also covers m_Window being
      // null before InitWindow.
      if (!m_WindowShown) return false;
      try
      {
        m_Window.Hide();
      }
      catch
      {
        // If Hide throws, true keeps the flag saying shown, so the next toggle tries hiding again
        // instead of showing.
        return true;
      }
      return false;
    }

    #region Page Navigations

    /// <summary>
    /// Heading colour, parsed once from a hex string when the class is first used and shared by
    /// every instance and every message.
    /// </summary>
    private static readonly Brush Blue = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#2150a1"));
    /// <summary>
    /// Body-text colour, built the same way and shared by all body lines on all three pages.
    /// </summary>
    private static readonly Brush Grey = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#FF4C5157"));
    /// <summary>
    /// Used only for the Warning heading of the generator page. The results page builds its Warning
    /// heading with Blue.
    /// </summary>
    private static readonly Brush Red = new SolidColorBrush(System.Windows.Media.Colors.Red);

    /// <summary>
    /// Generator page help: fourteen headings, each followed by its body lines, with a spacer after
    /// every section except the last, giving 69 entries. Every text line differs only in key,
    /// colour, weight and margin, so adding a line means building it here and inserting its Daten
    /// into the list below.
    /// </summary>
    private void OnNavigatedToGenerator(object p_Parameter)
    {
      // Published before the add event at the end of this method, so subscribers receive the reset
      // first and then this page's content.
      Clear();

      // Headings are Blue, bold and unindented. The body lines below are Grey, use the default
      // weight and are indented by c_IndentLvl1 or c_IndentLvl2.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputsH = ConstructNachricht("GeneratorHilfe_MinimumInputs", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground:Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputs001 = ConstructNachricht("GeneratorHilfe_MinimumInputsText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputs002 = ConstructNachricht("GeneratorHilfe_MinimumInputsText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // Each spacer comes from its own Construct call and is placed between sections in the list
      // below.
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocationH = ConstructNachricht("GeneratorHilfe_Location", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation001 = ConstructNachricht("GeneratorHilfe_LocationText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation002 = ConstructNachricht("GeneratorHilfe_LocationText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation003 = ConstructNachricht("GeneratorHilfe_LocationText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation004 = ConstructNachricht("GeneratorHilfe_LocationText004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation005 = ConstructNachricht("GeneratorHilfe_LocationText005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocation006 = ConstructNachricht("GeneratorHilfe_LocationText006", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer001 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleFieldH = ConstructNachricht("GeneratorHilfe_ModuleField", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleField001 = ConstructNachricht("GeneratorHilfe_ModuleFieldText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleField002 = ConstructNachricht("GeneratorHilfe_ModuleFieldText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // Built and listed third in its section even though its key ends in 005. Display order comes
      // only from the list below, not from key suffixes.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleField005 = ConstructNachricht("GeneratorHilfe_ModuleFieldText005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleField003 = ConstructNachricht("GeneratorHilfe_ModuleFieldText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleField004 = ConstructNachricht("GeneratorHilfe_ModuleFieldText004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer002 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeTipH = ConstructNachricht("GeneratorHilfe_Tip", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip = ConstructNachricht("GeneratorHilfe_TipText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer003 = ConstructSpacerNachricht(12);

      // Shares its resource key with the heading built for hilfeLocationH, so editing that
      // resource changes both headings. The two sections differ only in their body keys.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocationNH = ConstructNachricht("GeneratorHilfe_Location", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocationN001 = ConstructNachricht("GeneratorHilfe_Location002Text001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeLocationN002 = ConstructNachricht("GeneratorHilfe_Location002Text002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer004 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleTemperaturH = ConstructNachricht("GeneratorHilfe_ModuleTemperature", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleTemperatur001 = ConstructNachricht("GeneratorHilfe_ModuleTemperatureText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeModuleTemperatur002 = ConstructNachricht("GeneratorHilfe_ModuleTemperatureText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer005 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnbH = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObserved", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb001 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb002 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // Three sub-points at c_IndentLvl2, placed between lines at c_IndentLvl1, form a nested list
      // inside this section.
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb003 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb004 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb005 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      // Back at the first indent level after the nested sub-points.
      IAntwortObjekt<IHilfeNachrichtVm> hilfePhaseUnb006 = ConstructNachricht("GeneratorHilfe_PhaseUnbalanceObservedText006", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer006 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeCosPhiH = ConstructNachricht("GeneratorHilfe_CosPhi", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeCosPhi001 = ConstructNachricht("GeneratorHilfe_CosPhiText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeCosPhi002 = ConstructNachricht("GeneratorHilfe_CosPhiText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer007 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfePerfRatioH = ConstructNachricht("GeneratorHilfe_PerformanceRatio", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfePerfRatio001 = ConstructNachricht("GeneratorHilfe_PerformanceRatioText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfePerfRatio002 = ConstructNachricht("GeneratorHilfe_PerformanceRatioText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfePerfRatio003 = ConstructNachricht("GeneratorHilfe_PerformanceRatioText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer008 = ConstructSpacerNachricht(12);

      // Shares its resource key with hilfeModuleFieldH, so both sections show the same heading
      // text over different body lines.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTempH = ConstructNachricht("GeneratorHilfe_ModuleField", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp001 = ConstructNachricht("GeneratorHilfe_ModuleField002Text001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // Text002 to 005 are nested at c_IndentLvl2. Text006 returns to c_IndentLvl1.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp002 = ConstructNachricht("GeneratorHilfe_ModuleField002Text002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp003 = ConstructNachricht("GeneratorHilfe_ModuleField002Text003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp004 = ConstructNachricht("GeneratorHilfe_ModuleField002Text004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp005 = ConstructNachricht("GeneratorHilfe_ModuleField002Text005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTemp006 = ConstructNachricht("GeneratorHilfe_ModuleField002Text006", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer009 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeDNeigH = ConstructNachricht("GeneratorHilfe_InclinationAngle", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeDNeig001 = ConstructNachricht("GeneratorHilfe_InclinationAngleText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeDNeig002 = ConstructNachricht("GeneratorHilfe_InclinationAngleText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeDNeig003 = ConstructNachricht("GeneratorHilfe_InclinationAngleText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer010 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeAzimutH = ConstructNachricht("GeneratorHilfe_OrientationAngle", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeAzimut001 = ConstructNachricht("GeneratorHilfe_OrientationAngleText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeAzimut002 = ConstructNachricht("GeneratorHilfe_OrientationAngleText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer011 = ConstructSpacerNachricht(12);

      // The only heading in this class drawn with Red. Its body line still uses Grey and
      // c_IndentLvl1.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeWarningH = ConstructNachricht("GeneratorHilfe_Warning", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Red, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeWarning = ConstructNachricht("GeneratorHilfe_WarningText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer012 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeDKH = ConstructNachricht("GeneratorHilfe_DenmarkOnly", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      // Last section of the page: no spacer follows it, so the list ends on this body line.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeDK = ConstructNachricht("GeneratorHilfe_DenmarkOnlyText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));


      // Only each answer's Daten goes into the list. The order written here is the order passed to
      // ConstructMultiHilfeNachricht, so moving an entry here, not among the declarations above,
      // changes where it appears.
      List<IHilfeNachricht> hilfeNachrichten = new List<IHilfeNachricht>()
      {
        hilfeGlobalInputsH.Daten, hilfeGlobalInputs001.Daten, hilfeGlobalInputs002.Daten , spacer.Daten, 
        hilfeLocationH.Daten, hilfeLocation001.Daten, hilfeLocation002.Daten, hilfeLocation003.Daten, hilfeLocation004.Daten, hilfeLocation005.Daten, hilfeLocation006.Daten, spacer001.Daten,
        hilfeModuleFieldH.Daten, hilfeModuleField001.Daten, hilfeModuleField002.Daten, hilfeModuleField005.Daten, hilfeModuleField003.Daten, hilfeModuleField004.Daten, spacer002.Daten,
        hilfeTipH.Daten, hilfeTip.Daten, spacer003.Daten,
        hilfeLocationNH.Daten, hilfeLocationN001.Daten, hilfeLocationN002.Daten, spacer004.Daten,
        hilfeModuleTemperaturH.Daten, hilfeModuleTemperatur001.Daten, hilfeModuleTemperatur002.Daten, spacer005.Daten,
        hilfePhaseUnbH.Daten, hilfePhaseUnb001.Daten, hilfePhaseUnb002.Daten, hilfePhaseUnb003.Daten, hilfePhaseUnb004.Daten, hilfePhaseUnb005.Daten, hilfePhaseUnb006.Daten, spacer006.Daten,
        hilfeCosPhiH.Daten, hilfeCosPhi001.Daten, hilfeCosPhi002.Daten, spacer007.Daten,
        hilfePerfRatioH.Daten, hilfePerfRatio001.Daten, hilfePerfRatio002.Daten, hilfePerfRatio003.Daten, spacer008.Daten,
        hilfeTempH.Daten, hilfeTemp001.Daten, hilfeTemp002.Daten, hilfeTemp003.Daten, hilfeTemp004.Daten, hilfeTemp005.Daten, hilfeTemp006.Daten, spacer009.Daten,
        hilfeDNeigH.Daten, hilfeDNeig001.Daten, hilfeDNeig002.Daten, hilfeDNeig003.Daten, spacer010.Daten,
        hilfeAzimutH.Daten, hilfeAzimut001.Daten, hilfeAzimut002.Daten, spacer011.Daten,
        hilfeWarningH.Daten, hilfeWarning.Daten, spacer012.Daten, 
        hilfeDKH.Daten, hilfeDK.Daten
      };
      // All 69 entries become one multi-message, published as a single add event.
      IAntwortObjekt<IMultiHilfeNachrichtVm> hilfeMulti = ConstructMultiHilfeNachricht(hilfeNachrichten);
      AddNachricht(hilfeMulti.Daten);
    }

    /// <summary>
    /// Inverter page help, built with the same pattern: three sections with one, two and five body
    /// lines, separated by two spacers, giving 13 entries.
    /// </summary>
    private void OnNavigatedToWechselrichter(object p_Parameter)
    {
      // Clear first, as in the other handlers, so this page's content follows a reset.
      Clear();

      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputsH = ConstructNachricht("WechselrichterHilfe_MinimumInputs", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputs = ConstructNachricht("WechselrichterHilfe_MinimumInputsText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeOptionsH = ConstructNachricht("WechselrichterHilfe_Options", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeOptions001 = ConstructNachricht("WechselrichterHilfe_OptionsText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeOptions002 = ConstructNachricht("WechselrichterHilfe_OptionsText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer001 = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeTipH = ConstructNachricht("WechselrichterHilfe_Tip", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip001 = ConstructNachricht("WechselrichterHilfe_TipText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // TipText002 to 005 are nested at c_IndentLvl2 beneath TipText001, which sits at the first
      // level.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip002 = ConstructNachricht("WechselrichterHilfe_TipText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip003 = ConstructNachricht("WechselrichterHilfe_TipText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip004 = ConstructNachricht("WechselrichterHilfe_TipText004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip005 = ConstructNachricht("WechselrichterHilfe_TipText005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));

      // The tip section closes the list without a trailing spacer. Entries appear in the order
      // written here.
      List<IHilfeNachricht> hilfeNachrichten = new List<IHilfeNachricht>()
      {
        hilfeGlobalInputsH.Daten, hilfeGlobalInputs.Daten, spacer.Daten ,
        hilfeOptionsH.Daten, hilfeOptions001.Daten, hilfeOptions002.Daten, spacer001.Daten,
        hilfeTipH.Daten, hilfeTip001.Daten, hilfeTip002.Daten, hilfeTip003.Daten, hilfeTip004.Daten, hilfeTip005.Daten
      };
      // One multi-message for the whole page, published through AddNachricht.
      IAntwortObjekt<IMultiHilfeNachrichtVm> hilfeMulti = ConstructMultiHilfeNachricht(hilfeNachrichten);
      AddNachricht(hilfeMulti.Daten);
    }

    /// <summary>
    /// Results page help: sections for minimum inputs, tips and a warning, with one, seven and one
    /// body lines, separated by two spacers, giving 14 entries.
    /// </summary>
    private void OnNavigatedToErgebnis(object p_Parameter)
    {
      Clear();

      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputsH = ConstructNachricht("ErgebnisHilfe_MinimumInputs", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      // A single body line at c_IndentLvl1 under its heading.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeGlobalInputs = ConstructNachricht("ErgebnisHilfe_MinimumInputsText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer = ConstructSpacerNachricht(12);

      IAntwortObjekt<IHilfeNachrichtVm> hilfeTipH = ConstructNachricht("ErgebnisHilfe_Tip", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip001 = ConstructNachricht("ErgebnisHilfe_TipText001", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip002 = ConstructNachricht("ErgebnisHilfe_TipText002", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip003 = ConstructNachricht("ErgebnisHilfe_TipText003", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      // Only TipText004 and 005 sit at c_IndentLvl2. TipText006 and 007 return to the first level.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip004 = ConstructNachricht("ErgebnisHilfe_TipText004", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip005 = ConstructNachricht("ErgebnisHilfe_TipText005", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl2, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip006 = ConstructNachricht("ErgebnisHilfe_TipText006", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<IHilfeNachrichtVm> hilfeTip007 = ConstructNachricht("ErgebnisHilfe_TipText007", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));
      IAntwortObjekt<ISpacerHilfeNachrichtVm> spacer001 = ConstructSpacerNachricht(12);

      // Unlike the generator page, this Warning heading is built with Blue, not Red.
      IAntwortObjekt<IHilfeNachrichtVm> hilfeWarningH = ConstructNachricht("ErgebnisHilfe_Warning", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Blue, p_FontWeight: FontWeights.Bold, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager);
      IAntwortObjekt<IHilfeNachrichtVm> hilfeWarning = ConstructNachricht("ErgebnisHilfe_WarningText", p_FontSize: 12, p_TextAlignment: TextAlignment.Left, p_TextWrapping: TextWrapping.Wrap, p_Foreground: Grey, p_ResourceManager: omron.mitteilung.localization.Resources.ResourceManager, p_Margin: new Thickness(c_IndentLvl1, 0, 0, 0));

      // The warning pair closes the list with no spacer after it. Order here is the order the
      // multi-message receives.
      List<IHilfeNachricht> hilfeNachrichten = new List<IHilfeNachricht>()
      {
        hilfeGlobalInputsH.Daten, hilfeGlobalInputs.Daten, spacer.Daten,
        hilfeTipH.Daten, hilfeTip001.Daten, hilfeTip002.Daten, hilfeTip003.Daten, hilfeTip004.Daten, hilfeTip005.Daten, hilfeTip006.Daten, hilfeTip007.Daten, spacer001.Daten,
        hilfeWarningH.Daten, hilfeWarning.Daten
      };
      // Published after the Clear at the top of this handler, matching the other two handlers.
      IAntwortObjekt<IMultiHilfeNachrichtVm> hilfeMulti = ConstructMultiHilfeNachricht(hilfeNachrichten);
      AddNachricht(hilfeMulti.Daten);
    }
    #endregion Page Navigations
  }
}
