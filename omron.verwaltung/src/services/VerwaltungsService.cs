/*
 * Keeps one open photovoltaic project in memory and offers read and write methods for its
 * sections: inverters, country, name, sub-arrays, site settings, design result and yield. It loads
 * the inverter and PV module catalogues from files under the roaming application data folder. It
 * keeps a cache of user-defined modules and writes that cache back to its own file. It also
 * handles new, open, save and save-as with file dialogs. After a load or successful save,
 * CopyProjekt stores an XML round-trip copy of the project, and SpeichernNachfrage compares the
 * live project against that copy to decide whether to ask about saving. Lifecycle steps are
 * announced through event-aggregator events, and opening a file can renumber modules missing from
 * the catalogue into the user module list.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Diagnostics;
using System.ComponentModel;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.Regions;
using omron.contracts.enums;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.antwort;
using omron.contracts.services;
using omron.common;
using Galnelio.Common.Data;
using Galnelio.Artikel;
using Galnelio.Artikel.Data;
using Galnelio.Artikel.PVM.Data;
using Galnelio.Typ;
using Galnelio.Auslegung.Kombination;
using Galnelio.Interface.Elektrik;
using Microsoft.Win32;
using omron.verwaltung.data;

namespace omron.verwaltung.services
{
    internal class VerwaltungsService : IVerwaltungsService
    {
        /// <summary>
        /// Container used to create fresh projects, sub-arrays, snapshots and modules, and to reach
        /// IAuslegungsService while a file is being opened.
        /// </summary>
        private readonly IUnityContainer m_UnityContainer;
        /// <summary>
        /// Inverter catalogue, read in the constructor and again by DatenbankenNeuladen;
        /// GetAuslegungsWechselrichter searches it.
        /// </summary>
        private List<Wechselrichter> m_WechselrichterListe;
        /// <summary>
        /// PV module catalogue, read the same way; GetPvModulDatenbank hands out this list itself,
        /// not a copy.
        /// </summary>
        private List<Galnelio.Artikel.PVModul> m_PvModulListe;
        /// <summary>
        /// The project every Lade and Speichere method acts on; it is replaced by NeuesProjekt and
        /// by OeffneProjekt after a successful read.
        /// </summary>
        private IProjekt m_Projekt;
        /// <summary>
        /// Snapshot written by CopyProjekt and compared in SpeichernNachfrage; null means there is
        /// no snapshot, and then SpeichernNachfrage always asks.
        /// </summary>
        private IProjekt m_AltesProjekt;

        private readonly IFileAccessService m_FileAccessService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IRegionManager m_RegionManager;
        private readonly IAntwortHelperService m_AntwortHelperService;

        /// <summary>
        /// File the project was last opened from or saved to; it is null after NeuesProjekt and
        /// before the first save, which sends SpeichereProjekt down the Save As path.
        /// </summary>
        private FileInfo m_AktuellerFilename;

        /// <summary>
        /// Cache of user-defined modules, filled by GetBenutzerPvModulDatenbank or
        /// SpeichereBenutzerPvModulDatenbank; GetAuslegungsPvModul consults only this cache and
        /// does not read the file.
        /// </summary>
        private List<IPvModulM> m_BenutzerModule;

        public VerwaltungsService(IUnityContainer p_UnityContainer,
                                  IProjekt p_Projekt,
                                  IFileAccessService p_FileAccessService,
                                  IEventAggregator p_EventAggregator,
                                  IRegionManager p_RegionManager,
                                  IAntwortHelperService p_AntwortHelperService)
        {
            m_UnityContainer = p_UnityContainer;
            m_Projekt = p_Projekt;
            m_FileAccessService = p_FileAccessService;
            m_EventAggregator = p_EventAggregator;
            m_RegionManager = p_RegionManager;
            m_AntwortHelperService = p_AntwortHelperService;

            // Runs after the fields are set because both loaders go through m_FileAccessService;
            // an unsuccessful read gives an empty catalogue rather than an error.
            m_WechselrichterListe = LadeWechselrichterDatenbank();
            m_PvModulListe = LadePvModulDatenbank();
        }

        public void SpeichereWechselrichter(List<IWechselrichterM> p_Wechselrichter)
        {
            // Stores the caller's list reference in the project, so later changes to that list
            // show up in the project.
            m_Projekt.Wechselrichter = p_Wechselrichter;
        }

        public List<IWechselrichterM> LadeWechselrichter()
        {
            // Without a project a new empty list is returned; otherwise the project's own list is
            // returned, not a copy.
            if (m_Projekt == null)
            {
                return new List<IWechselrichterM>();
            }

            return m_Projekt.Wechselrichter;
        }

        public string LadeLand()
        {
            return m_Projekt.Projektdaten.Land;
        }

        public void SpeichereLand(string p_LandId)
        {
            m_Projekt.Projektdaten.Land = p_LandId;
        }

        public string LadeStandort()
        {
            return m_Projekt.Generator.GeneratorStandort.StandortId;
        }

        public void SpeichereProjektnamen(string p_Projektname)
        {
            m_Projekt.Projektdaten.Projektname = p_Projektname;
        }

        public string LadeProjektnamen()
        {
            return m_Projekt.Projektdaten.Projektname;
        }

        public ITeilgenerator LadeTeilgenerator(int p_GeneratorNummer)
        {
            // Each link of the chain is checked, so a missing project, generator, list or number
            // yields null instead of an exception.
            if (m_Projekt == null
                || m_Projekt.Generator == null
                || m_Projekt.Generator.TeilGeneratorListe == null
                || !m_Projekt.Generator.TeilGeneratorListe.ContainsKey(p_GeneratorNummer))
            {
                return null;
            }

            return m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer];
        }

        public Dictionary<int, ITeilgenerator> GetTeilgeneratoren()
        {
            var dicTgs = new Dictionary<int, ITeilgenerator>();

            if (m_Projekt.Generator != null)
            {
                // Keeps only sub-arrays that have at least one module and a module article number;
                // for example {1: 10 modules of "A", 2: 0 modules} gives just key 1. Keys are kept
                // as they are, so gaps in the numbering stay.
                foreach (var tg in m_Projekt.Generator.TeilGeneratorListe.Where(p_Item => p_Item.Value.Modulanzahl > 0 && !String.IsNullOrEmpty(p_Item.Value.PvModulSolSArtNr)))
                {
                    // The dictionary is new, but its values are the project's own sub-array
                    // objects, and OeffneProjekt relies on this when it renumbers modules.
                    dicTgs.Add(tg.Key, tg.Value);
                }
            }

            return dicTgs;
        }

        public void SpeicherTeilgenerator(int p_GeneratorNummer, ITeilgenerator p_Generator)
        {
            if (m_Projekt.Generator.TeilGeneratorListe.ContainsKey(p_GeneratorNummer))
            {
                //Early Binding, wenn beim erstmaligen Auslegen der erste Generator nachträglich entfernt wird. Ansonsten Fehler beim Neutralisieren
                m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer] = p_Generator;
            }
            else
            {
                // A number not yet present is added, so this overload both creates and replaces
                // entries.
                m_Projekt.Generator.TeilGeneratorListe.Add(p_GeneratorNummer, p_Generator);
            }
        }

        public void SpeicherTeilgenerator(int p_GeneratorNummer, string p_PvModulHersteller, string p_PvModulTyp,
                                          int p_PvModulAnzahl, double p_Neigung, double p_Ausrichtung, IPvModulM p_Modul)
        {
            if (!m_Projekt.Generator.TeilGeneratorListe.ContainsKey(p_GeneratorNummer))
            {
                // A missing number gets a new sub-array from the container; properties not set
                // below keep whatever that new object starts with.
                m_Projekt.Generator.TeilGeneratorListe.Add(p_GeneratorNummer, m_UnityContainer.Resolve<ITeilgenerator>());
            }

            // Only these six properties are written; an existing sub-array keeps all its other
            // values.
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].PvModulHersteller = p_PvModulHersteller;
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].PvModulSolSArtNr = p_PvModulTyp;
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].Modulanzahl = p_PvModulAnzahl;
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].Neigung = p_Neigung;
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].Ausrichtung = p_Ausrichtung;
            m_Projekt.Generator.TeilGeneratorListe[p_GeneratorNummer].Modul = p_Modul;
        }

        public void SpeicherGeneratorStandort(string p_StandortId, bool p_PhasenschieflastBeachten, double p_ModultemperaturMin, double p_ModultemperaturMax, double p_PhasenschieflastGlobal, CosPhiArt p_CosPhiArt, double p_CosPhi, double p_LeistungsverhaeltnisMin, double p_LeistungsverhaeltnisMax, bool p_DenmarkKp100LOnly, double p_EinstrahlungsAnpassungMin, double p_EinstrahlungsAnpassungMax, double p_EinstrahlungsAnpassung)
        {
            // Overwrites every listed setting on the project's existing site object in one go;
            // none of the previous values of these fields survive.
            m_Projekt.Generator.GeneratorStandort.StandortId = p_StandortId;
            m_Projekt.Generator.GeneratorStandort.PhasenschieflastBeachten = p_PhasenschieflastBeachten;
            m_Projekt.Generator.GeneratorStandort.ModultemperaturMin = p_ModultemperaturMin;
            m_Projekt.Generator.GeneratorStandort.ModultemperaturMax = p_ModultemperaturMax;
            m_Projekt.Generator.GeneratorStandort.PhasenschieflastGlobal = p_PhasenschieflastGlobal;
            m_Projekt.Generator.GeneratorStandort.CosPhiArt = p_CosPhiArt;
            m_Projekt.Generator.GeneratorStandort.CosPhi = p_CosPhi;
            m_Projekt.Generator.GeneratorStandort.LeistungsverhaeltnisMin = p_LeistungsverhaeltnisMin;
            m_Projekt.Generator.GeneratorStandort.LeistungsverhaeltnisMax = p_LeistungsverhaeltnisMax;
            m_Projekt.Generator.GeneratorStandort.DenmarkKp100LOnly = p_DenmarkKp100LOnly;
            m_Projekt.Generator.GeneratorStandort.EinstrahlungsAnpassungMin = p_EinstrahlungsAnpassungMin;
            m_Projekt.Generator.GeneratorStandort.EinstrahlungsAnpassungMax = p_EinstrahlungsAnpassungMax;
            m_Projekt.Generator.GeneratorStandort.EinstrahlungsAnpassung = p_EinstrahlungsAnpassung;
        }

        public void SpeichereEinstrahlungsAnpassung(double p_EinstrahlungsAnpassung)
        {
            // Changes only EinstrahlungsAnpassung and leaves EinstrahlungsAnpassungMin and
            // EinstrahlungsAnpassungMax as they are.
            m_Projekt.Generator.GeneratorStandort.EinstrahlungsAnpassung = p_EinstrahlungsAnpassung;
        }

        public Tuple<double, double> GetMinMaxTemperatur()
        {
            // Falls back to 25 and 70 when the project, its generator or its site object is
            // missing; Item1 is the minimum and Item2 the maximum.
            if (m_Projekt != null && m_Projekt.Generator != null && m_Projekt.Generator.GeneratorStandort != null)
            {
                return new Tuple<double, double>(m_Projekt.Generator.GeneratorStandort.ModultemperaturMin, m_Projekt.Generator.GeneratorStandort.ModultemperaturMax);
            }
            else
            {
                return new Tuple<double, double>(25, 70);
            }
        }

        public IGeneratorStandort LadeGeneratorStandort()
        {
            // Returns the project's site object itself, so a caller that changes it changes the
            // project.
            return m_Projekt.Generator.GeneratorStandort;
        }

        public bool? SpeichereProjekt()
        {
            // With a known file the project is written there without a dialog; otherwise saving
            // goes through SpeichereProjektUnter and its dialog.
            if (m_AktuellerFilename != null)
            {
                m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Publish(null);
                IAntwortObjekt antwort = m_FileAccessService.Serialize(m_Projekt, m_AktuellerFilename.FullName);
                // A failed write returns false and keeps the previous snapshot in place.
                if (!antwort.Erfolgreich)
                {
                    return false;
                }
                // The snapshot is taken only after a successful write, so it matches what was
                // written to disk.
                CopyProjekt();
                return true;
            }
            else
            {
                return SpeichereProjektUnter();
            }
        }

        public bool? SpeichereProjektUnter()
        {
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Publish(null);

            // Start name for the dialog: the project name plus the file extension if a name is
            // set, else the current file's full path, else the localized default name plus the
            // extension. For example, the project name "Roof" gives "Roof" plus the extension even
            // when a current file exists.
            string file = localization.Resources.DefaultProjektName + Properties.Resources.DateiEndung;

            // Default Dateiname auch bei neu gestartetem GUI
            if (m_Projekt.Projektdaten != null && !String.IsNullOrEmpty(m_Projekt.Projektdaten.Projektname))
            {
                file = m_Projekt.Projektdaten.Projektname + Properties.Resources.DateiEndung;
            }
            else if (m_AktuellerFilename != null)
            {
                file = m_AktuellerFilename.FullName;
            }

            SaveFileDialog dialog = new SaveFileDialog
            {
                FileName = file,
                Filter = localization.Resources.DateiDialogFilter
            };

            // ShowDialog returns true only when the user confirms a file name.
            bool? result = dialog.ShowDialog();

            // Only a confirmed dialog leads to a write; on cancel this service changes nothing and
            // returns the dialog's result.
            if (result.GetValueOrDefault() && result.HasValue)
            {
                // The chosen file becomes the current file, and its name is announced before the
                // project is written.
                m_AktuellerFilename = new FileInfo(dialog.FileName);
                m_EventAggregator.GetEvent<ProjektnameChangedEvent>().Publish(m_AktuellerFilename.Name);

                IAntwortObjekt antwort = m_FileAccessService.Serialize(m_Projekt, dialog.FileName);
                if (!antwort.Erfolgreich)
                {
                    // A failed write returns false without taking a new snapshot.
                    return false;
                }
                CopyProjekt();
            }

            // Returns the dialog's result after a successful write or a cancel, and false after a
            // failed write; SpeichernNachfrage treats anything but true as not saved.
            return result;
        }

        public void NeuesProjekt()
        {
            // Does nothing when the user cancels the save question or when the requested save does
            // not succeed.
            if (SpeichernNachfrage())
            {
                // A fresh project from the container replaces the current one; nothing from the
                // old project is carried over.
                m_Projekt = m_UnityContainer.Resolve<IProjekt>();
                CopyProjekt();
                m_AktuellerFilename = null;
                // Clearing the snapshot taken just before means the next SpeichernNachfrage asks
                // about saving even if nothing was edited. With no current file, the next save
                // opens the dialog.
                m_AltesProjekt = null;

                // Listeners get ProjektGeladenEvent with null here, whereas OeffneProjekt passes
                // the loaded project.
                m_EventAggregator.GetEvent<ProjektGeladenEvent>().Publish(null);

                m_EventAggregator.GetEvent<ClearWarnungEvent>().Publish(null);
                m_EventAggregator.GetEvent<ProjektnameChangedEvent>().Publish(String.Empty);
                // Switches the region named MainRegion to the view GeneratorOberflaecheV, then
                // asks for the first menu button to be selected.
                m_RegionManager.RequestNavigate("MainRegion", "GeneratorOberflaecheV");
                m_EventAggregator.GetEvent<SelectErstenMenueButtonEvent>().Publish(null);
            }
        }

        public bool SpeichernNachfrage()
        {
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Publish(null);

            // The question is asked when there is no snapshot or the project no longer Equals it;
            // an unchanged project returns true without asking.
            if (m_AltesProjekt == null || (m_AltesProjekt != null && !m_AltesProjekt.Equals(m_Projekt)))
            {
                var antwort = System.Windows.MessageBox.Show(localization.Resources.ProjektSpeichern, localization.Resources.ProjektSpeichernTitel, MessageBoxButton.YesNoCancel, MessageBoxImage.Question);

                // Cancel returns false, so callers such as NeuesProjekt abort; No falls through
                // and returns true without saving.
                if(antwort == MessageBoxResult.Cancel)
                {
                    return false;
                }
                else if(antwort == MessageBoxResult.Yes)
                {
                    bool? result = SpeichereProjekt();
                    // Yes returns true only when the save succeeded; a cancelled Save As dialog or
                    // a failed write returns false.
                    return result.GetValueOrDefault() && result.HasValue ? true : false;
                }
            }
            return true;
        }

        public void OeffneProjekt()
        {
            // Uses the same filter string as the Save As dialog.
            OpenFileDialog dialog = new OpenFileDialog { Filter = localization.Resources.DateiDialogFilter };

            // When a file is already open, the dialog starts in that file's folder with its name
            // filled in.
            if (m_AktuellerFilename != null)
            {
                dialog.InitialDirectory = m_AktuellerFilename.DirectoryName;
                dialog.FileName = m_AktuellerFilename.Name;
            }

            bool? result = dialog.ShowDialog();
            // Only a confirmed dialog opens the file; cancelling leaves the current project
            // untouched.
            if (result.GetValueOrDefault() && result.HasValue)
            {
                OeffneProjekt(dialog.FileName);
            }
        }

        public void OeffneProjekt(string p_FileName)
        {
            // A path that does not exist returns quietly, with no event and no change.
            if (!File.Exists(p_FileName))
            {
                return;
            }

            FileInfo datei = new FileInfo(p_FileName);

            // This instance only supplies the concrete project type for Deserialize; it is not
            // kept.
            IProjekt dummy = m_UnityContainer.Resolve<IProjekt>();
            // Laden des Projektes
            IAntwortObjekt<object> antwort = m_FileAccessService.Deserialize(datei.FullName, dummy.GetType());

            if (antwort.Erfolgreich == true)
            {
                m_Projekt = antwort.Daten as IProjekt;

                if (m_Projekt != null)
                {
                    // The file name is taken only once the project has loaded, so a failed open
                    // never makes the next save overwrite that file.
                    m_AktuellerFilename = datei;
                    m_EventAggregator.GetEvent<ProjektnameChangedEvent>().Publish(m_AktuellerFilename.Name);
                    // The snapshot is taken right after loading, before any module renumbering
                    // below changes the project.
                    CopyProjekt();
                    // The design service is put into loading mode for the whole event sequence and
                    // taken out of it after the last event.
                    IAuslegungsService auslegungsService = m_UnityContainer.Resolve<IAuslegungsService>();
                    auslegungsService.SetLoading(true);
                    m_EventAggregator.GetEvent<ErtragGeladenEvent>().Publish(m_Projekt);

                    // Only sub-arrays that have modules and an article number are checked, via
                    // GetTeilgeneratoren.
                    Dictionary<int, ITeilgenerator> tgs = GetTeilgeneratoren();
                    // The cache is made non-null here, so the Any calls below work on a list even
                    // when no user modules were ever loaded.
                    if (m_BenutzerModule == null)
                    {
                        m_BenutzerModule = new List<IPvModulM>();
                    }
                    foreach (var tg in tgs)
                    {
                        // Looks the sub-array's module up in the catalogue by its SolS article
                        // number.
                        Galnelio.Artikel.PVModul foundModul = GetPvModulDatenbank().SingleOrDefault(p_M => p_M.Artikelnummer.ArtikelnummerSolS.Equals(tg.Value.PvModulSolSArtNr));
                        if (foundModul != null)
                        {
                            // For a catalogue module, the tuple sent holds the sub-array number,
                            // the module count, the module's description text, Neigung and
                            // Ausrichtung.
                            m_EventAggregator.GetEvent<GeneratorChangedEvent>().Publish(new Tuple<int, int, string, double, double>(tg.Key, tg.Value.Modulanzahl, foundModul.Beschreibung[Galnelio.Typ.Beschreibungsart.BESCHREIBUNG].getText(), tg.Value.Neigung, tg.Value.Ausrichtung));
                        }
                        else
                        {
                            // A sub-array whose module is not in the catalogue keeps it when a
                            // user module has its article number; otherwise the module is
                            // registered as a user module under a new number: 8000 when there are
                            // no user modules, otherwise the highest numeric user number plus one.
                            int tempNr = 8000;
                            // The return value is ignored; the call is made so that
                            // m_BenutzerModule is filled from the user module file when the cache
                            // is empty.
                            this.GetBenutzerPvModulDatenbank();
                            // A user module that already has this article number covers the
                            // sub-array, so the sub-array is left unchanged.
                            if (m_BenutzerModule.Any(p_M => p_M.ArtNr == tg.Value.PvModulSolSArtNr))
                            {
                                continue;
                            }
                            if (m_BenutzerModule != null && m_BenutzerModule.Any())
                            {
                                List<string> artNrs = m_BenutzerModule.Select(p_M => p_M.ArtNr).ToList();
                                int i = 0;
                                // TryParse writes into the shared i, and Select reads it for the
                                // same element right after, because LINQ passes each element
                                // through Where and then Select before taking the next. For ArtNrs
                                // "8000", "8003" and "X1" this yields 8000 and 8003, so tempNr
                                // becomes 8004.
                                List<int> nrs = artNrs.Where(num => Int32.TryParse(num, out i)).Select(num => i).ToList();
                                if (nrs.Any())
                                {
                                    tempNr = nrs.Max() + 1;
                                }
                            }
                            // Overwrites the article number on the sub-array's own module object
                            // and the sub-array's, so the project now carries the new number for
                            // that module. The user list gains it and is written to its file, so
                            // the reload announced below, which rereads that file, finds it.
                            tg.Value.Modul.ArtNr = tempNr.ToString(System.Globalization.CultureInfo.InvariantCulture);
                            tg.Value.PvModulSolSArtNr = tg.Value.Modul.ArtNr;
                            // The sub-array's module object itself goes into the cache, so the
                            // cache and the project share that object.
                            m_BenutzerModule.Add(tg.Value.Modul);
                            // SpeichereBenutzerPvModulDatenbank replaces the cache with a copy of
                            // this list and writes it; its answer is not checked here.
                            this.SpeichereBenutzerPvModulDatenbank(m_BenutzerModule);

                            // DatenbankNeugeladenEvent is published once for each renumbered
                            // module.
                            m_EventAggregator.GetEvent<DatenbankNeugeladenEvent>().Publish(null);
                        }
                    }

                    // Published after all renumbering, so listeners receive the project with its
                    // new article numbers.
                    m_EventAggregator.GetEvent<ProjektGeladenEvent>().Publish(m_Projekt);

                    //nochmal das ganze Projekt zum setzen der Ausgaben und sonstiges...
                    m_EventAggregator.GetEvent<ProjektGeladenEvent>().Publish(m_Projekt);

                    // Passes the loaded design result to listeners before loading mode is switched
                    // off.
                    m_EventAggregator.GetEvent<AktualisiereErgebnisProjektEvent>().Publish(m_Projekt.Kombination);
                    auslegungsService.SetLoading(false);
                }
            }
        }

        public List<IWechselrichter> GetAuslegungsWechselrichter()
        {
            List<string> artikelliste = m_Projekt.Wechselrichter.Select(p_Artnummer => p_Artnummer.Artikelnummer).ToList(); // Artikelnummer der ausgelegten Wechselrichter;
            return GetAuslegungsWechselrichter(artikelliste);
        }

        public void SpeichereStandort(string p_StandortId)
        {
            m_Projekt.Generator.GeneratorStandort.StandortId = p_StandortId;
        }

        public List<Wechselrichter> GetWechselrichterDatenbank()
        {
            return m_WechselrichterListe;
        }

        public Galnelio.Interface.Elektrik.IPVModul GetAuslegungsPvModul(int p_Generatornummer)
        {
            Galnelio.Artikel.PVModul pvModul = null;
            // The sub-array number must exist in the project; its module article number is looked
            // up in the catalogue first.
            string artNr = m_Projekt.Generator.TeilGeneratorListe[p_Generatornummer].PvModulSolSArtNr;
            pvModul = m_PvModulListe.FirstOrDefault(p_Pvm => p_Pvm.Artikelnummer.ArtikelnummerSolS == artNr);

            // Only when the catalogue has no match is the cached user module list searched, and a
            // hit is turned into a catalogue-type module by ConvertModulBack.
            if (pvModul == null && m_BenutzerModule != null)
            {
                IPvModulM modul = m_BenutzerModule.FirstOrDefault(p_Pvm => p_Pvm.ArtNr == artNr);
                if (modul != null)
                {
                    pvModul = ConvertModulBack(modul);
                }
            }

            if (pvModul != null)
            {
                // A module from either source is wrapped in VerschaltungsPvModul; null means
                // neither list had the article number.
                return new VerschaltungsPvModul(pvModul);
            }
            else
            {
                return null;
            }
        }

        public List<Galnelio.Artikel.PVModul> GetPvModulDatenbank()
        {
            // Returns the cached list itself; DatenbankenNeuladen swaps in a new list rather than
            // changing this one.
            return m_PvModulListe;
        }

        private List<Wechselrichter> LadeWechselrichterDatenbank()
        {
            // The file name comes from resources and is combined with the roaming application data
            // folder.
            string pfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Properties.Resources.WechselrichterDB);
            IAntwortObjekt<List<Wechselrichter>> antwort = m_FileAccessService.Deserialize<List<Wechselrichter>>(pfad);
            // On success the deserialized list is used as it is; otherwise an empty list is used.
            List<Wechselrichter> liste = antwort.Erfolgreich ? antwort.Daten : new List<Wechselrichter>();

            return liste;
        }

        private List<Galnelio.Artikel.PVModul> LadePvModulDatenbank()
        {
            string pfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Properties.Resources.PvModulDB);
            IAntwortObjekt<List<Galnelio.Artikel.PVModul>> antwort = m_FileAccessService.Deserialize<List<Galnelio.Artikel.PVModul>>(pfad);
            // Unlike the inverter loader, this loader copies the deserialized modules into a new
            // list.
            List<Galnelio.Artikel.PVModul> liste = antwort.Erfolgreich ? new List<Galnelio.Artikel.PVModul>(antwort.Daten) : new List<Galnelio.Artikel.PVModul>();

            return liste;
        }

        public List<IWechselrichter> GetAuslegungsWechselrichter(List<string> p_ArtikelNummern)
        {
            List<IWechselrichter> liste = new List<IWechselrichter>();

            // The outer loop runs over the catalogue, so results come in catalogue order whatever
            // the order of p_ArtikelNummern, and a number that matches nothing is dropped.
            foreach (Wechselrichter wechselrichter in m_WechselrichterListe)
            {
                foreach (string artikelnummer in p_ArtikelNummern)
                {
                    if (artikelnummer != null)
                    {
                        // SolS article numbers match ignoring case, and customer article numbers
                        // only with exact case; for example, "ab-1" finds an inverter whose SolS
                        // number is "AB-1".
                        if (artikelnummer.Equals(wechselrichter.Artikelnummer.ArtikelnummerSolS, StringComparison.InvariantCultureIgnoreCase) || artikelnummer.Equals(wechselrichter.Artikelnummer.ArtikelnummerKunde))
                        {
                            liste.Add(new VerschaltungsWechselrichter(wechselrichter));
                            // Stopping at the first matching number adds each inverter at most
                            // once, even if the list names it twice.
                            break;
                        }
                    }
                }
            }

            return liste;
        }

        /// <summary>
        /// opens an URL with the default browser, if needed with the browser registered for HTTP
        /// </summary>
        /// <param name="p_Url">URL to open</param>
        /// <returns>Error when occurs an Error otherwise String.IsNullOrEmpty</returns>
        public string OpenUrl(string p_Url)
        {
            string error = String.Empty;
            try
            {
                // The first attempt hands the URL to the shell, which opens it with whatever
                // handler is registered.
                Process.Start(p_Url);
            }
            catch (Win32Exception win32Exception)
            {
                // This one Win32 error code is reported as the key NoBrowserFoundError; any other
                // Win32 error or exception keeps its message.
                if (win32Exception.ErrorCode == -2147467259)
                {
                    error = "NoBrowserFoundError";
                }
                else
                {
                    error = win32Exception.Message;
                }
            }
            catch (Exception ex)
            {
                error = ex.Message;
            }

            // Any failure of the first attempt triggers a second attempt with the browser found in
            // the registry.
            if (!String.IsNullOrEmpty(error))
            {
                try
                {
                    string browserPath = GetDefaultBrowser();
                    // GetDefaultBrowser marks failure with an "ERROR:" prefix, and in that case
                    // the first attempt's error is kept.
                    if (!browserPath.StartsWith("ERROR:"))
                    {
                        // The browser executable is started with the URL as its only argument, and
                        // success clears the error so that an empty string is returned.
                        var startInfo = new ProcessStartInfo { FileName = browserPath, Arguments = p_Url };
                        new Process { StartInfo = startInfo }.Start();
                        error = string.Empty;
                    }
                }
                catch (Exception exception)
                {
                    // A failure of the second attempt replaces the first error with this message.
                    error = exception.Message;
                }
            }

            return error;
        }

        public void DatenbankenNeuladen()
        {
            // Both catalogues are reread, while m_BenutzerModule is left as it is.
            m_WechselrichterListe = LadeWechselrichterDatenbank();
            m_PvModulListe = LadePvModulDatenbank();
        }

        public void SpeicherAuslegung(Galnelio.Auslegung.Kombination.Data p_Kombination)
        {
            m_Projekt.Kombination = p_Kombination;
        }

        public Galnelio.Auslegung.Kombination.Data LadeAuslegung()
        {
            return m_Projekt.Kombination;
        }

        public void SpeichereErtrag(IErtrag p_Ertrag)
        {
            m_Projekt.Ertrag = p_Ertrag;
        }

        public IErtrag LadeErtrag()
        {
            return m_Projekt.Ertrag;
        }

        public IAntwortObjekt SpeichereBenutzerPvModulDatenbank(List<IPvModulM> p_Module)
        {
            IAntwortObjekt antwort;

            try
            {
                // The cache becomes a copy of p_Module before writing, so it reflects the caller's
                // list even when the write fails.
                m_BenutzerModule = new List<IPvModulM>(p_Module);
                List<IPvModulM> mods = new List<IPvModulM>();
                // A second copy is handed to PvModuleList, which keeps the serialized list apart
                // from the cache.
                p_Module.ForEach(m => mods.Add(m));

                string pfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Properties.Resources.PfadEigenePvModulDB);
                PvModuleList list = new PvModuleList(mods, m_UnityContainer);

                IAntwortObjekt internalAntwort = m_FileAccessService.Serialize<PvModuleList>(list, pfad);
                // Only the success flag of the write is passed on, in a new answer object.
                antwort = m_AntwortHelperService.GetAntwortObjekt(internalAntwort.Erfolgreich);
            }
            catch (Exception exception)
            {
                // Any exception becomes an unsuccessful answer carrying it, with
                // Category.Exception.
                antwort = m_AntwortHelperService.GetAntwortObjekt(false, exception, Category.Exception);
            }

            return antwort;
        }

        public IAntwortObjekt<List<IPvModulM>> GetBenutzerPvModulDatenbank(bool p_Force = false)
        {
            IAntwortObjekt<List<IPvModulM>> antwort;

            try
            {
                // A non-empty cached list is returned as is unless p_Force asks to reread the
                // file; an empty or null cache is always read from the file.
                if (p_Force || m_BenutzerModule == null || m_BenutzerModule.Count == 0)
                {
                    // The file lives under the roaming application data folder, at a path taken
                    // from resources.
                    string pfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Properties.Resources.PfadEigenePvModulDB);
                    // A missing file counts as success with an empty list, and the cache is not
                    // touched.
                    if (!File.Exists(pfad))
                    {
                        antwort = m_AntwortHelperService.GetAntwortObjekt(true, new List<IPvModulM>());
                        return antwort;
                    }

                    // This is a static assignment, so it applies to every PvModuleList and not
                    // only to the one read here.
                    PvModuleList.UnityContainer = m_UnityContainer;
                    IAntwortObjekt<object> internalAntwort = m_FileAccessService.Deserialize(pfad, typeof(PvModuleList));
                    if (internalAntwort.Erfolgreich)
                    {
                        PvModuleList modulListe = internalAntwort.Daten as PvModuleList;
                        List<IPvModulM> liste = modulListe.List;
                        var erg = liste.ToList();
                        // The cache receives its own copy while the answer carries erg, so
                        // changing the returned list does not change the cache.
                        m_BenutzerModule = new List<IPvModulM>(erg);
                        antwort = m_AntwortHelperService.GetAntwortObjekt(true, erg);
                    }
                    else
                    {
                        // An unsuccessful read returns an unsuccessful answer with null data and
                        // leaves the cache as it was.
                        antwort = m_AntwortHelperService.GetAntwortObjekt<List<IPvModulM>>(false, null);
                    }
                }
                else
                {
                    // The cached list itself is returned here, not a copy.
                    antwort = m_AntwortHelperService.GetAntwortObjekt(true, m_BenutzerModule);
                }
            }
            catch (Exception exception)
            {
                // Exceptions become an answer built with Category.Warn.
                antwort = m_AntwortHelperService.GetAntwortObjekt<List<IPvModulM>>(exception, Category.Warn);
            }

            return antwort;
        }

        private string GetDefaultBrowser()
        {
            string result;
            Microsoft.Win32.RegistryKey browserKey = null;
            try
            {
                // Opens the HTTP open-command key read-only; a missing key leaves browserKey null,
                // and the next line then throws into the catch.
                browserKey = Registry.ClassesRoot.OpenSubKey(@"HTTP\shell\open\command", false);
                // The key's default value is a command line; it is lower-cased and stripped of
                // quotes.
                result = browserKey.GetValue(null).ToString().ToLower().Replace("\"", string.Empty);
                if (!result.EndsWith(".exe"))
                {
                    // Cuts off everything after the last ".exe"; for example,
                    // "C:\Apps\Browser.exe" --new "%1" becomes c:\apps\browser.exe --new %1 on the
                    // line above and then c:\apps\browser.exe.
                    result = result.Substring(0, result.LastIndexOf(@".exe") + 4);
                }
            }
            catch (Exception ex)
            {
                // Any failure becomes a string that starts with "ERROR: " and is followed by the
                // message, which OpenUrl checks for.
                result = string.Format("ERROR: {0}", ex.Message);
            }
            finally
            {
                if (browserKey != null)
                {
                    // The key is closed in finally whether reading succeeded or not.
                    browserKey.Close();
                }
            }
            return result;
        }

        private IPvModulM ConvertModul(Galnelio.Artikel.PVModul p_Modul)
        {
            // Builds a user module from a catalogue module. Pmpp feeds both MppLeistungW and
            // DcNennleistungW, and the catalogue's Laenge and Hoehe become Hoehe and Tiefe, which
            // mirrors ConvertModulBack.
            IPvModulM modul = m_UnityContainer.Resolve<IPvModulM>();
            modul.ArtNr = p_Modul.Artikelnummer.ArtikelnummerSolS;
            modul.Hersteller = p_Modul.Hersteller.ID;
            modul.MppLeistungW = p_Modul.Pmpp.Value_Statisch.Value;
            modul.MppSpannungStcV = p_Modul.Umpp.Value_Statisch.Value;
            modul.MppStromStcA = p_Modul.Impp.Value_Statisch.Value;
            modul.DcNennleistungW = p_Modul.Pmpp.Value_Statisch.Value;
            modul.Wirkungsgrad = p_Modul.Wirkungsgrad.Eta_Absolut.Wert;
            modul.KurzschlussstromStcA = p_Modul.Isc.Value_Statisch.Value;
            modul.LeerlaufspannungStcV = p_Modul.Uoc.Value_Statisch.Value;
            modul.Zelltyp = p_Modul.Zelle.Zellen.TextKey;
            modul.Hoehe = p_Modul.Abmessung.Laenge.Wert;
            modul.Breite = p_Modul.Abmessung.Breite.Wert;
            modul.Tiefe = p_Modul.Abmessung.Hoehe.Wert;
            modul.Name = p_Modul.Beschreibung[Galnelio.Typ.Beschreibungsart.BESCHREIBUNG].getText();

            return modul;
        }

        private Galnelio.Artikel.PVModul ConvertModulBack(IPvModulM p_Modul)
        {
            Galnelio.Artikel.PVModul modul = new Galnelio.Artikel.PVModul();
            // ArtNr fills both article number slots, so lookups by ArtikelnummerSolS find the
            // converted module under its user number.
            modul.Artikelnummer = new Artikelnummer(p_Modul.ArtNr, p_Modul.ArtNr, String.Empty, String.Empty);
            modul.Hersteller = new Hersteller(p_Modul.Hersteller, p_Modul.Hersteller);
            // Pmpp takes DcNennleistungW with zero tolerance, a zero coefficient and a zero second
            // value.
            modul.Pmpp = new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.DcNennleistungW), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(0)),
                                        new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(0), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(0)));
            // Each electrical value pairs the STC value with its Initial counterpart, and the
            // coefficients are divided by 1000, so -120 becomes -0.12. Umpp takes the
            // TkLeerlaufspannung coefficients and Impp the TkKurzschlussstrom ones.
            modul.Umpp = new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.MppSpannungStcV), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkLeerlaufspannungMvProK / 1000)),
                                        new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.MppSpannungStcInitialV), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkLeerlaufspannungInitialMvProK / 1000)));
            modul.Impp = new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.MppStromStcA), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkKurzschlussstromMaProK / 1000)),
                                        new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.MppStromStcInitialA), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkKurzschlussstromInitialMaProK / 1000)));
            modul.Wirkungsgrad = new Wirkungsgrad(new WertMitEinheit(p_Modul.Wirkungsgrad));
            modul.Isc = new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.KurzschlussstromStcA), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkKurzschlussstromMaProK / 1000)),
                                       new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.KurzschlussstromStcInitialA), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkKurzschlussstromInitialMaProK / 1000)));
            modul.Uoc = new Elektrisch(new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.LeerlaufspannungStcV), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkLeerlaufspannungMvProK / 1000)),
                                       new TechnischerWertMitTK(new TechnischerWert(new WertMitEinheit(p_Modul.LeerlaufspannungInititalV), new Toleranz(new WertMitEinheit(0), new WertMitEinheit(0))), new Temperaturkoeffizient(p_Modul.TkLeerlaufspannungInitialMvProK / 1000)));
            // Zelle gets only the cell type text key; Zellenmaterial and ElektrischeBelastbarkeit
            // are new objects, with only MaxSystemspannung filled in.
            modul.Zelle = new Zelle();
            modul.Zelle.Zellen = new Galnelio.Typ.Zellen();
            modul.Zelle.Zellen.TextKey = p_Modul.Zelltyp;
            modul.Zelle.Zellenmaterial = new Zellenmaterial();
            modul.ElektrischeBelastbarkeit = new ElektrischeBelastbarkeit();
            modul.ElektrischeBelastbarkeit.MaxSystemspannung = new WertMitEinheit { Wert = p_Modul.MaxSystemspannungV };
            // Hoehe maps to Laenge and Tiefe to Hoehe, reversing ConvertModul.
            modul.Abmessung = new Abmessung { Laenge = new WertMitEinheit { Wert = p_Modul.Hoehe } };
            modul.Abmessung.Breite = new WertMitEinheit { Wert = p_Modul.Breite };
            modul.Abmessung.Hoehe = new WertMitEinheit { Wert = p_Modul.Tiefe };
            modul.Beschreibung = new BeschreibungsList();

            // The description list is new and empty, so the BESCHREIBUNG entry is always created
            // here before the name is added under a new CultureInfo.
            if (!modul.Beschreibung.ContainsKey(Galnelio.Typ.Beschreibungsart.BESCHREIBUNG))
            {
                modul.Beschreibung.Add(Galnelio.Typ.Beschreibungsart.BESCHREIBUNG, new MehrsprachlicherText());
            }
            modul.Beschreibung[Galnelio.Typ.Beschreibungsart.BESCHREIBUNG].Add(new Galnelio.Common.Data.CultureInfo(), p_Modul.Name);

            return modul;
        }

        /// <summary>
        /// Takes a snapshot of the current project by writing it to XML in memory and reading it
        /// into m_AltesProjekt. SpeichernNachfrage compares against this snapshot with Equals to
        /// decide whether there are unsaved changes. Each call reads into a fresh snapshot object.
        /// </summary>
        private void CopyProjekt()
        {
            using (System.IO.MemoryStream ms = new MemoryStream())
            {
                XmlWriterSettings setting = new XmlWriterSettings()
                {
                    ConformanceLevel = ConformanceLevel.Auto
                };

                using (XmlWriter writer = XmlWriter.Create(ms, setting))
                {
                    // The writer is flushed and closed before the stream is rewound, so all of the
                    // XML is in the stream when reading starts.
                    m_Projekt.WriteXml(writer);
                    writer.Flush();
                    writer.Close();
                }

                // Rewinds to the start so the reader sees the XML just written.
                ms.Seek(0, SeekOrigin.Begin);

                // A fresh snapshot each time, so a section now null does not keep its old value.
                m_AltesProjekt = m_UnityContainer.Resolve<IProjekt>();

                using (XmlReader reader = XmlReader.Create(ms))
                {
                    m_AltesProjekt.ReadXml(reader);
                    reader.Close();
                }
            }
        }

        /// <summary>
        /// Creates each missing folder of a path below the application data folder, plus an empty
        /// file for a part that has an extension. Returns the full path, or an empty string on any
        /// exception.
        /// </summary>
        private string createPathUnderAppdata(string p_Path)
        {
            string path;
            try
            {
                string appdata = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                if (p_Path.StartsWith(appdata))
                {
                    // A path that already starts with the application data folder is made relative
                    // first; for example, appdata\A\B\c.xml becomes A\B\c.xml.
                    p_Path = p_Path.Replace(appdata, string.Empty).Trim(Path.DirectorySeparatorChar);
                }

                List<string> subDirectories = p_Path.Split(Path.DirectorySeparatorChar).ToList();
                path = appdata;
                while (subDirectories.Count > 0)
                {
                    path = Path.Combine(path, subDirectories[0]);
                    // A part with an extension is treated as a file and a part without one as a
                    // folder; for A\B\c.xml this creates A, A\B and an empty c.xml when they are
                    // missing.
                    if (Path.HasExtension(path))
                    {
                        if (!File.Exists(path))
                        {
                            // The created stream is closed at once, so only an empty file remains.
                            var sw = File.Create(path);
                            sw.Close();
                        }
                    }
                    else
                    {
                        if (!Directory.Exists(path))
                        {
                            Directory.CreateDirectory(path);
                        }
                    }

                    subDirectories.RemoveAt(0);
                }
            }
            catch
            {
                return string.Empty;
            }
            return path;
        }
    }
}
