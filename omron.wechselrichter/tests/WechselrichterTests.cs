/*
 * Integration tests that assemble the dependency container as a program start does, then exercise
 * the real service of the inverter page against the bundled databases in a fresh temporary folder.
 * One test checks which inverters two site IDs yield and how the MPP-tracker filters narrow them.
 * The other checks that selection changes are announced, saved into a project file, restored when
 * a second container opens that file, and how null and empty selections are written. Each
 * container gets the folder passed to Starte, and each test creates its own.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Galnelio.Auslegung.Kombination;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using Xunit;

namespace omron.wechselrichter.Tests
{
    public class WechselrichterTests
    {
        /// <summary>
        /// Registered once, in the static constructor, before any test touches a type that refers
        /// to Visibility. The handler answers only requests for PresentationCore and returns null
        /// for the rest, so normal resolution continues.
        /// </summary>
        static WechselrichterTests()
        {
            // Mono hat kein PresentationCore: dessen Typ Visibility (in IWechselrichterVm) liefert diese Assembly.
            AppDomain.CurrentDomain.AssemblyResolve += (p_S, p_E) => p_E.Name.StartsWith("PresentationCore,") ? typeof(WechselrichterTests).Assembly : null;
        }

        // Ein Programmstart: Prism-Dienste, die Dienste der Verwaltung (omron.verwaltung) und dieses Moduls, %APPDATA% in
        // einem eigenen Ordner (die mitgelieferten Datenbanken werden dort angelegt).
        private static IUnityContainer Starte(string p_AppData)
        {
            // The variable is process-wide, so the latest call of Starte decides where data files
            // go. The second container in AuswahlImProjekt uses the same folder and sees the same
            // files.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", p_AppData);
            var container = new UnityContainer();
            // A single event aggregator per container, so the test's subscription and the row view
            // models share one instance.
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterInstance<IRegionManager>(new RegionManager(container));
            container.RegisterType<IAuslegungsService, Auslegung>(new ContainerControlledLifetimeManager());
            var verwaltung = new omron.verwaltung.ModuleInit(container, container.Resolve<IRegionManager>(), container.Resolve<IEventAggregator>());
            // The Verwaltung registration method is not public, so it is invoked through
            // reflection; this module's RegistriereDienste is called directly.
            typeof(omron.verwaltung.ModuleInit).GetMethod("RegistriereDienste", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(verwaltung, null);
            new ModuleInit(container, container.Resolve<IRegionManager>()).RegistriereDienste();
            return container;
        }

        private static string NeuerOrdner()
        {
            // A hyphen-free GUID makes every folder unique, so tests never share databases.
            string ordner = Path.Combine(Path.GetTempPath(), "w017_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }

        private static string[] Artikel(IEnumerable<IWechselrichterVm> p_Liste)
        {
            // Reduces rows to article numbers so that Assert.Equal compares the lists in order.
            return p_Liste.Select(p_Wr => p_Wr.GetModel().Artikelnummer).ToArray();
        }

        // Frankfurt (Deutschland) und Kopenhagen (Dänemark) zeigen nur die dort freigegebenen Wechselrichter;
        // der Filter nach MPP-Trackern grenzt die Liste ein.
        [Fact]
        public void FreigegebeneWechselrichterUndMpptFilter()
        {
            var service = Starte(NeuerOrdner()).Resolve<IWechselrichterOberflaecheService>();

            var deutschland = service.GetWechselrichter("141").Daten;
            Assert.Equal(new[] { "WR-C-3000-1", "WR-C-3680-2", "WR-C-6000-1", "WR-D-5000-2", "WR-D-10000-3" }, Artikel(deutschland));
            var daenemark = service.GetWechselrichter("501").Daten;
            Assert.Equal(new[] { "WR-C-3000-1", "WR-C-6000-1", "WR-D-5000-2", "WR-D-10000-3" }, Artikel(daenemark));
            var c3000 = daenemark[0];
            Assert.Equal("1", c3000.AnzahlMppt);
            Assert.Equal("IP65", c3000.Schutzart);

            var filter = service.LadeWechselrichterFilter("501");
            // Filter names are the tracker counts, so index 1 below is the filter for two
            // trackers.
            Assert.Equal(new[] { "1", "2", "3" }, filter.Select(p_F => p_F.Name));
            // For site 501 only WR-D-5000-2 has two trackers, while site 141 also yields
            // WR-C-3680-2.
            Assert.Equal(new[] { "WR-D-5000-2" }, Artikel(daenemark.Where(p_Wr => filter[1].Filter(p_Wr))));
            Assert.Equal(new[] { "WR-C-3680-2", "WR-D-5000-2" }, Artikel(deutschland.Where(p_Wr => service.LadeWechselrichterFilter("141")[1].Filter(p_Wr))));
        }

        // Die Auswahl meldet sich (omron.ergebnis plant neu), geht ins Projekt und kommt beim Öffnen zurück; keine Auswahl
        // (null) lässt die gespeicherte stehen, eine leere Auswahl leert sie.
        [Fact]
        public void AuswahlImProjekt()
        {
            string ordner = NeuerOrdner();
            string datei = Path.Combine(ordner, "halle.pvp");
            var container = Starte(ordner);
            var gemeldet = new List<string>();
            container.Resolve<IEventAggregator>().GetEvent<WechselrichterAuswahlChangedEvent>().Subscribe(p_M => gemeldet.Add(p_M.Artikelnummer));
            var verwaltung = container.Resolve<IVerwaltungsService>();
            container.Resolve<IFileAccessService>().Serialize(container.Resolve<IProjekt>(), datei);
            verwaltung.OeffneProjekt(datei);

            var service = container.Resolve<IWechselrichterOberflaecheService>();
            var liste = service.GetWechselrichter("501").Daten;
            // Setting Checked through the row publishes the selection event, so exactly rows 1 and
            // 3 are reported, in the order they were set.
            liste[1].Checked = true;
            liste[3].Checked = true;
            Assert.Equal(new[] { "WR-C-6000-1", "WR-D-10000-3" }, gemeldet);
            service.SpeicherAusgewaehlteWechselrichter(liste.Where(p_Wr => p_Wr.Checked).ToList());
            Assert.True(verwaltung.SpeichereProjekt());

            // A second container on the same folder behaves like a fresh program start that only
            // knows the saved file.
            var geoeffnet = Starte(ordner);
            geoeffnet.Resolve<IVerwaltungsService>().OeffneProjekt(datei);
            var wieder = geoeffnet.Resolve<IWechselrichterOberflaecheService>();
            Assert.Equal(new[] { "WR-C-6000-1", "WR-D-10000-3" }, wieder.LadeWechselrichter().Select(p_M => p_M.Artikelnummer));
            // The stored models keep full data, not only article numbers: the second entry's
            // maximum DC current is 44.0, compared to one decimal place.
            Assert.Equal(44.0, wieder.LadeWechselrichter()[1].DcStromMax, 1);

            wieder.SpeicherAusgewaehlteWechselrichter(null);
            Assert.Equal(2, wieder.LadeWechselrichter().Count);
            wieder.SpeicherAusgewaehlteWechselrichter(new List<IWechselrichterVm>());
            Assert.Empty(wieder.LadeWechselrichter());
        }
    }

    // Stand-in für den Auslegungsdienst (omron.ergebnis): das Öffnen eines Projekts meldet ihm nur das Laden.
    public class Auslegung : IAuslegungsService
    {
        /// <summary>
        /// Every member returns null or its argument, or does nothing, so no layout is computed
        /// while these tests open projects.
        /// </summary>
        public DataList StarteAuslegung() { return null; }
        public IVerschaltungM VerschalteNach(IVerschaltungM p_VerschaltungM) { return p_VerschaltungM; }
        public void SetLoading(bool p_Loading) { }
        public DataList GetKombination() { return null; }
        public void SetKombination(DataList p_Kombination) { }
        public void SetVerschaltungInKombination(IVerschaltungM p_VerschaltungM) { }
    }
}

namespace System.Windows
{
    /// <summary>
    /// Steht unter Mono (nur in den Tests) für den gleichnamigen Typ aus PresentationCore.
    /// </summary>
    public enum Visibility { Visible, Hidden, Collapsed }
}
