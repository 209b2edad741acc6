/*
 * Supplies generator models, PV module manufacturers and PV module data to the generator views.
 * Nearly every public method wraps its result in an answer object from the helper service, so
 * exceptions come back as failed answers instead of being thrown. Module data comes from two
 * sources, both read through the administration service: the built-in module database and a
 * user-defined module list. Manufacturers merged from both sources are cached in m_Hersteller and
 * user modules in m_BenutzerModule. InitHersteller and LadeBenutzerModule fill these caches
 * lazily, so the lookup methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using Galnelio.Artikel;
using Galnelio.Typ;
using omron.controls;

namespace omron.generator.services
{
	class GeneratorService : IGeneratorService
	{
		private readonly IUnityContainer m_UnityContainer;
		private readonly IAntwortHelperService m_AntwortHelperService;
		private readonly IVerwaltungsService m_VerwaltungsService;
		private readonly IEventAggregator m_EventAggregator;
		/// <summary>
		/// Manufacturer cache, null until the first InitHersteller call. It is only ever replaced
		/// as a whole, and only after the new list has been fully built.
		/// </summary>
		private ObservableCollection<IHerstellerM> m_Hersteller;
		private readonly Dictionary<string, List<IPvModulM>> m_Module;
		/// <summary>
		/// Raised on every GetModel call and never lowered, so numbers keep rising even after
		/// ResetModel.
		/// </summary>
		private int m_Counter;
		/// <summary>
		/// User module cache. InitHersteller can leave it null when the read fails, while
		/// LadeBenutzerModule always leaves a list, empty on failure.
		/// </summary>
		private List<IPvModulM> m_BenutzerModule;

		public GeneratorService(IUnityContainer p_UnityContainer, IAntwortHelperService p_AntwortHelperService, IVerwaltungsService p_VerwaltungsService, IFileAccessService p_FileAccessService, IEventAggregator p_EventAggregator)
		{
			m_UnityContainer = p_UnityContainer;
			m_AntwortHelperService = p_AntwortHelperService;
			m_VerwaltungsService = p_VerwaltungsService;
			m_EventAggregator = p_EventAggregator;
			m_Module = new Dictionary<string, List<IPvModulM>>();
			// Every SelectErstenMenueButtonEvent checks the generator button, and the event
			// payload is ignored.
			m_EventAggregator.GetEvent<SelectErstenMenueButtonEvent>().Subscribe(SelectGeneratorButton);
		}

		private void SelectGeneratorButton(object p_O)
		{
			// Looked up by the named registration, so it is the same button only if the container
			// holds that name as a single instance.
			var generator = m_UnityContainer.Resolve<HauptmenueButton>("GeneratorButton");
			generator.IsChecked = true;
		}

		/// <summary>
		/// Rebuilds the manufacturer cache from the database modules plus the user modules, keeping
		/// one entry per Id.
		/// </summary>
		private void InitHersteller(bool p_Force = false)
		{
			var solSModule = m_VerwaltungsService.GetPvModulDatenbank();

			// Taken from the user module cache, which is loaded first when it is empty or forced.
			List<IPvModulM> module = null;
			if (p_Force)
				m_BenutzerModule = null;

			// Hole Benutzerdefinierte Module
			if(m_BenutzerModule == null || m_BenutzerModule.Count == 0 || p_Force)
			{
				var antwortModulListe = m_VerwaltungsService.GetBenutzerPvModulDatenbank(p_Force);
				// On a failed read the previous list stays, but after a forced call it stays null,
				// and only database manufacturers are listed.
				if (antwortModulListe.Erfolgreich && antwortModulListe.Daten != null)
				{
					m_BenutzerModule = new List<IPvModulM>(antwortModulListe.Daten);
				}
			}


			module = m_BenutzerModule;

			// Groups database modules by manufacturer ID and takes the name from the first module
			// with that ID, so three modules with ID "X" give one entry named after the first.
			var query = from pvm in solSModule
						group pvm by pvm.Hersteller.ID
							into h
							select new Hersteller { Id = h.Key, Name = solSModule.First(p_Pvm2 => p_Pvm2.Hersteller.ID.Equals(h.Key)).Hersteller.Name };

			List<Hersteller> herstellerListe = query.ToList();

			IEnumerable<Hersteller> benutzerListe;
			
			if (module != null)
			{
				// User modules hold the manufacturer as a plain string, so that one key serves as
				// both Id and Name.
				benutzerListe = from pvm in module
								group pvm by pvm.Hersteller
									into h
									select new Hersteller { Id = h.Key, Name = h.Key };

				// User entries are appended after the database entries, so when an Id appears in
				// both, the deduplication below keeps the database entry and its name.
				herstellerListe.AddRange(benutzerListe.ToList());
			}

			//Suche doppelte Hersteller-Id raus und lösche sie
			var uniqueList = herstellerListe
				.GroupBy(h => h.Id)
				.Select(grp => grp.First())
				.ToList();


			ObservableCollection<IHerstellerM> osc = new ObservableCollection<IHerstellerM>();

			// Konvertiere die Typen in die Omron-Modelle
			foreach (Hersteller h in uniqueList)
			{
				IHerstellerM her = m_UnityContainer.Resolve<IHerstellerM>();
				her.Id = h.Id;
				her.Name = h.Name;
				osc.Add(her);
			}

			// Assigned only after every entry has been converted, so an exception above leaves the
			// old cache in place.
			m_Hersteller = new ObservableCollection<IHerstellerM>(osc);

		}

		/// <summary>
		/// Funktion um internes Modul (von SolS), in Omron-Typ umzuwandeln
		/// </summary>
		/// <param name="p_Modul"></param>
		/// <returns></returns>
		private IPvModulM ConvertModul(PVModul p_Modul)
		{
			// Maps a database module field by field onto a container-resolved model; any missing
			// nested value throws and fails the calling method.
			IPvModulM modul = m_UnityContainer.Resolve<IPvModulM>();
			modul.ArtNr = p_Modul.Artikelnummer.ArtikelnummerSolS;
			// Stores the manufacturer ID string, which GetPvModulTypen and InitHersteller later
			// compare against manufacturer Ids.
			modul.Hersteller = p_Modul.Hersteller.ID;
			modul.MppLeistungW = p_Modul.Pmpp.Value_Statisch.Value;
			modul.MppSpannungStcV = p_Modul.Umpp.Value_Statisch.Value;
			modul.MppStromStcA = p_Modul.Impp.Value_Statisch.Value;
			modul.DcNennleistungW = p_Modul.Pmpp.Value_Statisch.Value;
			modul.Wirkungsgrad = p_Modul.Wirkungsgrad.Eta_Absolut.Wert;
			modul.KurzschlussstromStcA = p_Modul.Isc.Value_Statisch.Value;
			modul.LeerlaufspannungStcV = p_Modul.Uoc.Value_Statisch.Value;
			modul.Zelltyp = p_Modul.Zelle.Zellen.TextKey;
			modul.Modultechnologie = p_Modul.Zelle.Zellenmaterial.TextKey;
			// Dimensions are remapped: length goes to Hoehe, width to Breite, and height to Tiefe.
			modul.Hoehe = p_Modul.Abmessung.Laenge.Wert;
			modul.Breite = p_Modul.Abmessung.Breite.Wert;
			modul.Tiefe = p_Modul.Abmessung.Hoehe.Wert;
			modul.Name = p_Modul.Beschreibung[Beschreibungsart.BESCHREIBUNG].getText();
			modul.TkLeerlaufspannungMvProK = p_Modul.Uoc.Value_Statisch.TK;
			modul.TkKurzschlussstromMaProK = p_Modul.Isc.Value_Statisch.TK;
			modul.MppSpannungStcInitialV = p_Modul.Umpp.Value_Initial.Value;
			modul.MppStromStcInitialA = p_Modul.Impp.Value_Initial.Value;
			modul.LeerlaufspannungInititalV = p_Modul.Uoc.Value_Initial.Value;
			modul.KurzschlussstromStcInitialA = p_Modul.Isc.Value_Initial.Value;
			modul.TkLeerlaufspannungInitialMvProK = p_Modul.Uoc.Value_Initial.TK;
			modul.TkKurzschlussstromInitialMaProK = p_Modul.Isc.Value_Initial.TK;
			modul.MaxSystemspannungV = p_Modul.ElektrischeBelastbarkeit.MaxSystemspannung.Wert;
			return modul;

		}

		/// <summary>
		/// Funktion um einen GeneratorModel Objekt abzufragen
		/// </summary>
		/// <returns>IGeneratorM</returns>
		public IAntwortObjekt<IGeneratorM> GetModel()
		{
			IAntwortObjekt<IGeneratorM> antwortObjekt;
			try
			{
				IGeneratorM generatorM = m_UnityContainer.Resolve<IGeneratorM>();
				// The pre-increment makes the first call give "Generator 1" with Nummer 1, the
				// second "Generator 2".
				generatorM.GeneratorBezeichnung = string.Format("Generator {0}", ++m_Counter);
				generatorM.Nummer = m_Counter;
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, generatorM);
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IGeneratorM>(ex);
			}

			return antwortObjekt;
		}

		/// <summary>
		/// Replaces the caller's reference with a fresh model that keeps only the number, label and
		/// module selection; all other settings return to their defaults. The parameter is ref
		/// because a new instance is assigned.
		/// </summary>
		public void ResetModel(ref IGeneratorM p_Model)
		{
			int nummer = p_Model.Nummer;
			string hersteller = p_Model.ModulHersteller;
			string typ = p_Model.ModulTyp;
			p_Model = m_UnityContainer.Resolve<IGeneratorM>();
			p_Model.Nummer = nummer;
			p_Model.GeneratorBezeichnung = string.Format("Generator {0}", nummer);
			p_Model.ModulHersteller = hersteller;
			p_Model.ModulTyp = typ;
		}

		/// <summary>
		/// Funktion, um die PV-Modulhersteller zu bekommen
		/// </summary>
		/// <param name="p_Force">Flag, ob die bereits geladenen Modul-Hersteller wieder geladen werden sollen</param>
		/// <returns>IAntwortObjekt</returns>
		public IAntwortObjekt<ObservableCollection<IHerstellerM>> GetPvModulHersteller(bool p_Force = false)
		{
			IAntwortObjekt<ObservableCollection<IHerstellerM>> antwortObjekt;
			try
			{
				// Reloads when the cache is missing, empty or forced, and a forced call also
				// re-reads the user modules.
				if (m_Hersteller == null || m_Hersteller.Count == 0 || p_Force)
					InitHersteller(p_Force);
				if (m_Hersteller != null)
				{
					// Callers get a new collection, so adding or removing items does not alter the
					// cache, although the item objects are shared.
					ObservableCollection<IHerstellerM> osc = new ObservableCollection<IHerstellerM>(m_Hersteller);
					antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, osc);
				}
				else
				{
					antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(false, new ObservableCollection<IHerstellerM>());
				}
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<ObservableCollection<IHerstellerM>>(ex);
			}
			return antwortObjekt;
		}

		/// <summary>
		/// Funktion, um die PV-Modul-Typen von einem Hersteller zu bekommen
		/// </summary>
		/// <param name="p_Hersteller"></param>
		/// <returns></returns>
		public IAntwortObjekt<ObservableCollection<IPvModulM>> GetPvModulTypen(IHerstellerVm p_Hersteller)
		{
			IAntwortObjekt<ObservableCollection<IPvModulM>> antwortObjekt;
			try
			{
				ObservableCollection<IPvModulM> ret = new ObservableCollection<IPvModulM>();

				// Hole alle PV-Module
				var module = m_VerwaltungsService.GetPvModulDatenbank();

				// Select aus der Liste die PV-Module von dem Hersteller
				var query = from pvm in module
							where pvm.Hersteller.ID.Equals(p_Hersteller.Id)
							select pvm;

				// Konvertiere die Module in den Omron-Typ
				foreach (PVModul m in query)
				{
					IPvModulM tmp = ConvertModul(m);
					ret.Add(tmp);
				}

				// Hole Benutzerdefinierte Module
				LadeBenutzerModule();

				// Compares the stored manufacturer string with the selected Id, just as
				// InitHersteller used that string as the Id.
				var modulQuery = from pvm in m_BenutzerModule
								 where pvm.Hersteller.Equals(p_Hersteller.Id)
								 select pvm;
				modulQuery.ToList().ForEach(um => ret.Add(um));

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, new ObservableCollection<IPvModulM>(ret));
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<ObservableCollection<IPvModulM>>(ex);
			}

			return antwortObjekt;
		}

		/// <summary>
		/// Fills the user module cache when it is empty; a failed read leaves it empty.
		/// </summary>
		private void LadeBenutzerModule()
		{
			// An empty cache counts as not loaded, so an empty or failed read is retried on every
			// call. Unlike InitHersteller, there is no force option.
			if(m_BenutzerModule == null || m_BenutzerModule.Count == 0)
			{
				var modulListe = m_VerwaltungsService.GetBenutzerPvModulDatenbank();
				if (modulListe.Erfolgreich && modulListe.Daten != null)
				{
					m_BenutzerModule = new List<IPvModulM>(modulListe.Daten);
				}
				else
					m_BenutzerModule = new List<IPvModulM>();
			}
		}

		public IAntwortObjekt<IHerstellerVm> GetHerstellerVm(IHerstellerM p_HerstellerM)
		{
			IAntwortObjekt<IHerstellerVm> antwortObjekt;

			try
			{
				IHerstellerVm hersteller = m_UnityContainer.Resolve<IHerstellerVm>();
				hersteller.Id = p_HerstellerM.Id;
				hersteller.Name = p_HerstellerM.Name;
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, hersteller);
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IHerstellerVm>(ex);
			}

			return antwortObjekt;
		}

		public IAntwortObjekt<IPvModulVm> GetModulVm(IPvModulM p_ModulM)
		{
			IAntwortObjekt<IPvModulVm> antwortObjekt;

			try
			{
				IPvModulVm modul = m_UnityContainer.Resolve<IPvModulVm>();
				// The view model takes the model through SetzeModel instead of through copied
				// properties.
				modul.SetzeModel(p_ModulM);
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, modul);
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IPvModulVm>(ex);
			}

			return antwortObjekt;
		}

		public IAntwortObjekt<IHerstellerM> GetHersteller(string p_HerstellerId)
		{
			IAntwortObjekt<IHerstellerM> antwortObjekt;

			try
			{
				// Not forced, so an existing cache is reused even if the user modules have
				// changed.
				if (m_Hersteller == null || m_Hersteller.Count == 0)
					InitHersteller();
				// The deduplication in InitHersteller allows at most one match. If there is none
				// the answer is still successful and carries null.
				IHerstellerM hersteller = m_Hersteller.SingleOrDefault(h => h.Id.Equals(p_HerstellerId));
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, hersteller);
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IHerstellerM>(ex);
			}

			return antwortObjekt;
		}

		public IAntwortObjekt<IPvModulM> GetPvModul(string p_ModulArtNr)
		{
			IAntwortObjekt<IPvModulM> antwortObjekt;

			try
			{
				var module = m_VerwaltungsService.GetPvModulDatenbank();

				// Hole zuerst das PV-Modul aus der SolS Datenbank
				PVModul modul = module.SingleOrDefault(p_M => p_M.Artikelnummer.ArtikelnummerSolS.Equals(p_ModulArtNr));
				// Wenn das PV_Modul aus SolS null ist, dann ist es vermutlich ein Benutzerdefinierter Artikel, hole diesen
				if (modul == null)
					LadeBenutzerModule();
				// The database match wins, and the user list is searched only when the database
				// has none. A number found in neither source gives a successful answer with null.
				IPvModulM ret = modul != null ? ConvertModul(modul) : m_BenutzerModule.SingleOrDefault(p_Um => p_Um.ArtNr.Equals(p_ModulArtNr));

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, ret);
			}
			catch (Exception ex)
			{

				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IPvModulM>(ex);
			}

			return antwortObjekt;
		}

		public IAntwortObjekt<IEnumerable<IZelltypVm>> GetZelltypen()
		{
			IAntwortObjekt<IEnumerable<IZelltypVm>> antwortObjekt = null;

			try
			{
				Zellen[] zellenTypen = Zellen.getZellenTypen();

				List<IZelltypVm> ret = new List<IZelltypVm>();
				foreach (Zellen z in zellenTypen)
				{
					IZelltypVm zelle = m_UnityContainer.Resolve<IZelltypVm>();
					// The text key is the string form of each cell type.
					zelle.TextKey = z.ToString();
					ret.Add(zelle);
				}
				// The cast makes the generic type argument IEnumerable<IZelltypVm>, matching this
				// method's return type instead of List<IZelltypVm>.
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt(true, (IEnumerable<IZelltypVm>) ret);
			}
			catch (Exception ex)
			{
				antwortObjekt = m_AntwortHelperService.GetAntwortObjekt<IEnumerable<IZelltypVm>>(ex);
			}

			return antwortObjekt;
		}
	}
}
