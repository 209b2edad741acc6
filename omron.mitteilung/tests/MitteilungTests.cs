/*
 * Boots the modules the way the shell does and then drives the Mitteilung view models only through
 * the shared event aggregator, checking what their properties show afterwards. Each test calls
 * Starte first, which gives it its own settings folder, main window and container, and only then
 * resolves services from that container. Sprache stands in for a language switch: it sets the
 * thread culture and then publishes it. Wert and Sende reach members and events whose types are
 * WPF types through reflection. Later steps rely on the language left by earlier ones, so the
 * order of steps inside a test matters.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.mitteilung.viewmodels;
using omron.mitteilung.views;
using Xunit;
using GeneratorTexte = omron.generator.localization.Resources;

namespace omron.mitteilung.Tests
{
    public class MitteilungTests
    {
        /// <summary>
        /// A static constructor runs once, before the first test, so the resolver is in place
        /// before any module type that refers to these assemblies is loaded; any other assembly
        /// name returns null and resolves as usual.
        /// </summary>
        static MitteilungTests()
        {
            // Mono hat kein PresentationCore/-Framework: die Typen, die das Modul lädt, liefert diese Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) =>
                p_E.Name.StartsWith("PresentationCore,") || p_E.Name.StartsWith("PresentationFramework,") ? typeof(MitteilungTests).Assembly : null;
        }

        // Ein Programmstart wie die Shell: Hauptfenster, Prism-Dienste, dann die Module omron.verwaltung, omron.mitteilung (Initialize) und omron.generator;
        // %APPDATA% in einem eigenen Ordner (die mitgelieferten Standorte werden dort angelegt).
        private static IUnityContainer Starte()
        {
            // The GUID in "N" format is 32 hex digits without hyphens, so every call gets a new
            // folder and no test reads settings files written by another.
            string ordner = Path.Combine(Path.GetTempPath(), "m014_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            // On Unix runtimes Environment.SpecialFolder.ApplicationData is taken from this
            // variable, so the settings path built from it points into the new folder.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ordner);
            // The constructor sets Application.Current, which the modules read to find the main
            // window; the height 700, left 30 and top 20 set here are the values the help window
            // test expects back.
            new Application { MainWindow = new Window { Height = 700, Left = 30, Top = 20 } };
            var container = new UnityContainer();
            // A container-controlled lifetime makes every Resolve return the same aggregator, so
            // events the test publishes reach the subscribers the modules registered.
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterInstance<IRegionManager>(new RegionManager(container));
            var regionen = container.Resolve<IRegionManager>();
            var events = container.Resolve<IEventAggregator>();
            // Only RegistriereDienste runs for the Verwaltung and Generator modules, so they
            // register their services without building views; the Mitteilung module is the only
            // one fully initialized.
            Registriere(new omron.verwaltung.ModuleInit(container, regionen, events));
            new ModuleInit(container, regionen).Initialize();
            Registriere(new omron.generator.ModuleInit(container, regionen, events));
            return container;
        }

        private static void Registriere(object p_Modul)
        {
            p_Modul.GetType().GetMethod("RegistriereDienste", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(p_Modul, null);
        }

        // Wie FlaggenVm/ShellService: erst die Sprache des Threads, dann das Ereignis.
        private static void Sprache(IEventAggregator p_Events, string p_Kultur)
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(p_Kultur);
            p_Events.GetEvent<SpracheChangedEvent>().Publish(Thread.CurrentThread.CurrentUICulture);
        }

        // Eigenschaften und Ereignisse mit WPF-Typen (Visibility, Brush) gehen über Reflexion.
        private static object Wert(object p_Vm, string p_Name)
        {
            return p_Vm.GetType().GetProperty(p_Name).GetValue(p_Vm, null);
        }

        private static void Sende(IEventAggregator p_Events, Type p_Ereignis, object p_Daten)
        {
            // GetEvent is made generic over a runtime type, so the test never has to name the
            // payload type of the event.
            object ereignis = typeof(IEventAggregator).GetMethod("GetEvent").MakeGenericMethod(p_Ereignis).Invoke(p_Events, null);
            // The payload goes in as the one argument of Publish on the concrete event type.
            ereignis.GetType().GetMethod("Publish").Invoke(ereignis, new[] { p_Daten });
        }

        // Der Fokus auf einem Feld gibt dessen Hilfetext (in der gewählten Sprache); jede Seite füllt das
        // Hilfefenster mit ihrer Hilfe, das Fenster wird neben dem Hauptfenster gezeigt und versteckt, Schließen versteckt.
        [Fact]
        public void KontexthilfeUndHilfefenster()
        {
            var container = Starte();
            var events = container.Resolve<IEventAggregator>();
            var hilfe = container.Resolve<IHilfeVm>();
            // The language is set before the help text is published, so the first assertion reads
            // the German text.
            Sprache(events, "de-DE");
            // wie GeneratorVm.GotFocus
            events.GetEvent<HelpTextChangedEvent>().Publish(Tuple.Create(GeneratorTexte.ResourceManager, "Generator_ModulAnzahl"));
            Assert.Equal("Modulanzahl", hilfe.HelpText);
            Sprache(events, "en-GB");
            // Only the language changes here; the same resource manager and key give the English
            // text without a new HelpTextChangedEvent.
            Assert.Equal("Number of modules", hilfe.HelpText);

            // wie GeneratorOberflaecheVm und WechselrichterOberflaecheVm beim Navigieren
            var fenster = (Window)container.Resolve(typeof(HilfeFensterV));
            var nachrichten = ((HilfeFensterVm)fenster.DataContext).Nachrichten;
            events.GetEvent<NavigatedToGeneratorOberflaecheEvent>().Publish(null);
            events.GetEvent<NavigatedToWechselrichterOberflaecheEvent>().Publish(null);
            // Two pages were navigated, but exactly one entry is expected: the second page's help
            // replaces the first instead of adding to it.
            var seite = Assert.IsAssignableFrom<IMultiHilfeNachrichtVm>(Assert.Single(nachrichten));
            Assert.Equal(13, seite.Nachrichten.Count);
            // The culture is still en-GB from the earlier switch, so the second message comes back
            // in English.
            Assert.Equal("Choose at least one inverter for the design.", ((IHilfeNachrichtVm)seite.Nachrichten[1]).Text);

            var dienst = container.Resolve<IHilfeFensterService>();
            // A new Window starts collapsed, so the help window is hidden until the service first
            // toggles it.
            Assert.False(fenster.IsVisible);
            dienst.ToggleVisibility();
            Assert.True(fenster.IsVisible);
            // Width 500, and height, left and top equal to the main window values set in Starte.
            Assert.Equal(new[] { 500.0, 700, 30, 20 }, new[] { fenster.Width, fenster.Height, fenster.Left, fenster.Top });
            dienst.ToggleVisibility();
            Assert.False(fenster.IsVisible);
            dienst.ToggleVisibility();
            // After Close the window is not visible, yet the next toggle shows it again, so the
            // service keeps using the same window instance.
            fenster.Close();
            Assert.False(fenster.IsVisible);
            dienst.ToggleVisibility();
            Assert.True(fenster.IsVisible);
        }

        // Die Übersicht zeigt Land und Ort, die Dächer mit Modul und Anzahl (auch die der Auslegung) und die Warnungen,
        // Nachrichten und den Fortschritt, die die anderen Module senden, und löscht sie wieder.
        [Fact]
        public void UebersichtZeigtUndLoescht()
        {
            var container = Starte();
            var events = container.Resolve<IEventAggregator>();
            var uebersicht = container.Resolve<IUebersichtVm>();
            Sprache(events, "de-DE");
            // Land und Ort wie GeneratorOberflaecheVm (Id der Kategorie, Id des Standorts)
            events.GetEvent<LandAuswahlChangedEvent>().Publish("10131");
            events.GetEvent<OrtAuswahlChangedEvent>().Publish("501");
            // The country is expected to come back as a category with a German name, while the
            // place keeps only the id it was given.
            Assert.Equal(new[] { "Dänemark", "501" }, new[] { uebersicht.Land.Names["de-DE"], uebersicht.Ort.Id });

            // Dächer wie GeneratorVm (Nummer, Anzahl, Modul, Neigung, Ausrichtung), Anzahl wie AuslegungsService
            events.GetEvent<GeneratorChangedEvent>().Publish(Tuple.Create(1, 20, "Modul A", 30.0, 180.0));
            events.GetEvent<GeneratorChangedEvent>().Publish(Tuple.Create(2, 0, "Modul B", 10.0, 90.0));
            // A module count for roof 1 arrives after its GeneratorChangedEvent and replaces the
            // 20 with 24; tilt 30.0 and azimuth 180.0 are expected as "30" and "180".
            events.GetEvent<ModulanzahlChanged>().Publish(Tuple.Create(1, 24));
            Assert.Equal(new[] { "Modul A", "24", "30", "180" }, new[] { uebersicht.TG1.ModulName, uebersicht.TG1.AnzahlModule, uebersicht.TG1.Neigung, uebersicht.TG1.Ausrichtung });
            // Roof 2 was published with a count of 0 and is expected to stay collapsed, as is roof
            // 3, which was never sent.
            Assert.Equal(new object[] { Visibility.Visible, Visibility.Collapsed, Visibility.Collapsed },
                         new[] { Wert(uebersicht, "TG1Visible"), Wert(uebersicht, "TG2Visible"), Wert(uebersicht, "TG3Visible") });

            // Warnungen wie GeneratorVm, ErgebnisVerschaltungVm, AuslegungsService; jede hat einen Text
            foreach (Warnmeldung warnung in Enum.GetValues(typeof(Warnmeldung)))
            {
                events.GetEvent<WarnungEvent>().Publish(warnung);
                Assert.False(string.IsNullOrEmpty(uebersicht.Warning), warnung.ToString());
            }
            // The state after the loop, which ended with the last enumeration value, shows the
            // stop sign in red.
            Assert.Equal(new object[] { Visibility.Visible, Brushes.Red }, new[] { Wert(uebersicht, "StoppschildVisibility"), Wert(uebersicht, "WarningForeground") });
            events.GetEvent<WarnungEvent>().Publish(Warnmeldung.WartungRegler);
            // WartungRegler is expected to hide the stop sign and turn the text green.
            Assert.Equal(new object[] { Visibility.Collapsed, Brushes.Green }, new[] { Wert(uebersicht, "StoppschildVisibility"), Wert(uebersicht, "WarningForeground") });
            events.GetEvent<WarnungEvent>().Publish(Warnmeldung.ZelltypUnzulaessig);
            Assert.Equal("Der Zelltyp des gewählten Moduls ist nicht zulässig.", uebersicht.Warning);
            Sprache(events, "en-GB");
            Assert.Equal("The cell type of the selected module is not permitted.", uebersicht.Warning);

            // Nachricht wie GeneratorOberflaecheVm (Dänemark), Fortschritt wie ErgebnisOberflaecheVm
            Sende(events, typeof(ShowUebersichtNachricht), Tuple.Create("Meldung_GeneratorOberflaeche_DenmarkKp100L", GeneratorTexte.ResourceManager, (Brush)Brushes.Black));
            events.GetEvent<ToggleProgressVisibilityEvent>().Publish(true);
            // The culture is still en-GB, so the message starts with the English country name.
            Assert.StartsWith("Denmark:", uebersicht.Nachricht);
            Assert.Equal(new object[] { Visibility.Visible, Visibility.Visible, Visibility.Visible },
                         new[] { Wert(uebersicht, "NachrichtVisible"), Wert(uebersicht, "WarningVisible"), Wert(uebersicht, "ProgressVisible") });

            events.GetEvent<ClearUebersichtNachricht>().Publish(null);
            events.GetEvent<ClearWarnungEvent>().Publish(null);
            events.GetEvent<ToggleProgressVisibilityEvent>().Publish(false);
            // Concatenation passes when each property is null or empty, so this checks only that
            // neither still holds text.
            Assert.Equal("", uebersicht.Nachricht + uebersicht.Warning);
            Assert.Equal(new object[] { Visibility.Collapsed, Visibility.Collapsed, Visibility.Collapsed },
                         new[] { Wert(uebersicht, "NachrichtVisible"), Wert(uebersicht, "WarningVisible"), Wert(uebersicht, "ProgressVisible") });
        }
    }
}
