/*
 * Reads a serialized location project from a file under the user's application-data folder and
 * answers queries about its categories, locations and raw data, each wrapped in an answer object
 * from the helper service. Categories form a tree through ParentId: entries without a parent are
 * treated as continents, and their direct children as countries. The constructor reads the file
 * once, and StandorteNeuladen reads it again and clears the cached country and per-category
 * location lists. Queries copy file entries into fresh model objects with their own name
 * dictionaries, and the Get methods turn exceptions into failed answers.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.data;
using omron.verwaltung.models;
using omron.verwaltung.Properties;

namespace omron.verwaltung.services
{
	public class StandortService : IStandortService
	{
		private readonly IUnityContainer m_UnityContainer;
		private readonly IFileAccessService m_FileAccessService;
		private readonly IAntwortHelperService m_AntwortHelperService;

		/// <summary>
		/// Holds the last project that was read successfully; if the first read fails it stays
		/// null, and the queries that use it then throw inside their try blocks and return failed
		/// answers.
		/// </summary>
		private IStandortProjekt m_StandortProjekt;

		/// <summary>
		/// Country cache filled by GetLaender; a null or empty value makes the next call rebuild
		/// it.
		/// </summary>
		private ObservableCollection<IKategorieM> m_Laender;
		/// <summary>
		/// Cache keyed by filter category id, holding the locations under that category and its
		/// descendants, as built by GetStandorte.
		/// </summary>
		private Dictionary<string, List<IStandortM>> m_Standorte;

		private List<IKategorieM> m_Kontinente;

		public StandortService(IFileAccessService p_FileAccessService, IUnityContainer p_UnityContainer, IAntwortHelperService p_AntwortHelperService)
		{
			m_UnityContainer = p_UnityContainer;
			m_FileAccessService = p_FileAccessService;
			m_AntwortHelperService = p_AntwortHelperService;

			m_Standorte = new Dictionary<string, List<IStandortM>>();

			// Reading here means every query works on file data from the start, unless the read
			// fails.
			Einlesen();
		}

		private void Einlesen(bool p_Reset = false)
		{
			var antwort = m_FileAccessService.Deserialize<StandortProjekt>(Path.Combine(
				Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
				Resources.StandortePfad));

			// A failed read or missing data leaves the previous project and all caches untouched.
			if (antwort.Erfolgreich && antwort.Daten != null)
			{
				m_StandortProjekt = antwort.Daten;

				// Caches are cleared only after a successful read, so they never mix old lists
				// with a new project.
				if (p_Reset)
				{
					m_Laender = null;
					m_Standorte = new Dictionary<string, List<IStandortM>>();
				}

				InitKontinente();
			}
		}

		private void InitKontinente()
		{
			m_Kontinente = new List<IKategorieM>();
			IKategorieM kategorie;
			foreach (var k in m_StandortProjekt.KategorieListe)
			{
				if (string.IsNullOrEmpty(k.ParentId))
				{
					kategorie = m_UnityContainer.Resolve<IKategorieM>();
					kategorie.Id = k.Id;
					kategorie.Names = new Dictionary<string, string>(k.Names);
					m_Kontinente.Add(kategorie);
				}
			}
		}

		/// <summary>
		/// Returns the root id plus the ids of all its descendants, depth first. Example: A has
		/// child B, B has child C; catList starts as [B], recursion on B yields [C, B], giving [B,
		/// C, B], then A is appended and Distinct leaves [B, C, A].
		/// </summary>
		private List<string> GetKategorienIds(string p_RootId)
		{
			var catList =
				m_StandortProjekt.KategorieListe.Where(p_K => !string.IsNullOrEmpty(p_K.ParentId) && p_K.ParentId.Equals(p_RootId))
					.Select(p_K => p_K.Id)
					.ToList();

			if (catList.Any())
			{
				var tmpList = new List<string>();
				foreach (var c in catList)
				{
					tmpList.AddRange(GetKategorienIds(c));
				}
				catList.AddRange(tmpList);
			}

			catList.Add(p_RootId);

			// Duplicates appear because each child id is collected both here and by its own
			// recursive call.
			return catList.Distinct().ToList();
		}

		public IAntwortObjekt<ObservableCollection<IKategorieM>> GetLaender()
		{
			IAntwortObjekt<ObservableCollection<IKategorieM>> ret = null;
			// An empty result is never cached, so an empty country list is rebuilt on every call.
			if (m_Laender == null || m_Laender.Count == 0)
			{
				try
				{
					ObservableCollection<IKategorieM> laender = new ObservableCollection<IKategorieM>();
					if (m_StandortProjekt != null && m_StandortProjekt.KategorieListe != null && m_StandortProjekt.KategorieListe.Count > 0)
					{
						// A country is any category whose ParentId equals the id of a root
						// category; the inner root query is evaluated again for each element.
						m_StandortProjekt.KategorieListe
							.Where(k => m_StandortProjekt.KategorieListe.Where(k2 => string.IsNullOrEmpty(k2.ParentId)).Select(k2 => k2.Id).Contains(k.ParentId))
							.ToList()
							.ForEach(k =>
								{
									IKategorieM kategorie = m_UnityContainer.Resolve<IKategorieM>();
									kategorie.Id = k.Id;
									kategorie.ParentId = k.ParentId;
									kategorie.Names = new Dictionary<string, string>(k.Names);
									laender.Add(kategorie);
								});

						// The cache gets its own collection, so callers changing the returned
						// collection do not alter it, though the items are shared.
						m_Laender = new ObservableCollection<IKategorieM>(laender);
					}
					ret = m_AntwortHelperService.GetAntwortObjekt(true, laender);
				}
				catch (Exception ex)
				{
					ret = m_AntwortHelperService.GetAntwortObjekt<ObservableCollection<IKategorieM>>(ex, Category.Warn);
				}
			}

			else
			{
				// Each call returns a new collection holding the same cached item objects.
				var laender = new ObservableCollection<IKategorieM>(m_Laender);
				ret = m_AntwortHelperService.GetAntwortObjekt(true, laender);
			}

			return ret;
		}

		public IAntwortObjekt<IStandortM> GetStandortById(string p_Id)
		{
			IAntwortObjekt<IStandortM> ret = null;
			try
			{
				IStandortM standort = null;
				foreach (var s in m_StandortProjekt.StandortListe)
				{
					// The first matching id wins; if none matches, standort stays null and a
					// failed answer with null data is returned.
					if (s.Id.Equals(p_Id))
					{
						standort = m_UnityContainer.Resolve<IStandortM>();
						standort.Id = s.Id;
						standort.KategorieId = s.KategorieId;
						standort.RohdatenId = s.RohdatenId;
						standort.Names = new Dictionary<string, string>(s.Names);
						break;
					}
				}
				ret = m_AntwortHelperService.GetAntwortObjekt(standort != null, standort);
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IStandortM>(ex, Category.Warn);
			}
			return ret;
		}

		public IAntwortObjekt<IKategorieM> GetKategorieById(string p_KategorieId)
		{
			IAntwortObjekt<IKategorieM> ret;
			try
			{
				// SingleOrDefault throws when two categories share the id, which is reported with
				// Category.Exception; an unknown id gives a successful answer with null data.
				var kategorie =
					m_StandortProjekt.KategorieListe.Where(k => string.Equals(k.Id, p_KategorieId))
						.Select(k => new KategorieM { Id = k.Id, ParentId = k.ParentId, Names = new Dictionary<string, string>(k.Names) })
						.SingleOrDefault();

				ret = m_AntwortHelperService.GetAntwortObjekt(true, (IKategorieM)kategorie);
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IKategorieM>(ex, Category.Exception);
			}
			return ret;
		}

		public IAntwortObjekt<ObservableCollection<IStandortM>> GetStandorte(IStandortFilter p_Filter)
		{
			IAntwortObjekt<ObservableCollection<IStandortM>> ret = null;
			try
			{
				var standorteAll = new List<IStandortM>();

				// Copies of all locations are built on every call, even when the filtered result
				// then comes from the cache.
				foreach (var s in m_StandortProjekt.StandortListe)
				{
					IStandortM standort = m_UnityContainer.Resolve<IStandortM>();
					standort.Id = s.Id;
					standort.KategorieId = s.KategorieId;
					standort.RohdatenId = s.RohdatenId;
					standort.Names = new Dictionary<string, string>(s.Names);

					standorteAll.Add(standort);
				}

				IEnumerable<IStandortM> standorteTmp = new List<IStandortM>(standorteAll.ToList());
				if (p_Filter != null && !string.IsNullOrEmpty(p_Filter.KategorieId))
				{
					// A cache hit returns a new list over the objects stored on the first call for
					// this category, not the copies just built.
					if (m_Standorte.ContainsKey(p_Filter.KategorieId))
					{
						standorteTmp = new List<IStandortM>(m_Standorte[p_Filter.KategorieId]);
					}
					else
					{
						// Matches locations in the filter category and in any category below it in
						// the tree.
						var catlist = GetKategorienIds(p_Filter.KategorieId);

						standorteAll = standorteAll.Where(s => catlist.Contains(s.KategorieId)).ToList();
						standorteTmp = new List<IStandortM>(standorteAll.ToList());

						m_Standorte.Add(p_Filter.KategorieId, new List<IStandortM>(standorteTmp));
					}

				}
				ret = m_AntwortHelperService.GetAntwortObjekt(true, new ObservableCollection<IStandortM>(standorteTmp));
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<ObservableCollection<IStandortM>>(ex, Category.Warn);
			}
			return ret;
		}

		public IAntwortObjekt<IKategorieVm> GetKategorieVm(IKategorieM p_KategorieM)
		{
			IAntwortObjekt<IKategorieVm> ret = null;
			try
			{
				IKategorieVm vm = m_UnityContainer.Resolve<IKategorieVm>();
				vm.Id = p_KategorieM.Id;
				vm.Names = new Dictionary<string, string>(p_KategorieM.Names);

				ret = m_AntwortHelperService.GetAntwortObjekt(true, vm);
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IKategorieVm>(ex, Category.Warn);
			}
			return ret;
		}

		public IAntwortObjekt<IStandortVm> GetStandortVm(IStandortM p_StandortM, IRohdatenM p_RohdatenM)
		{
			IAntwortObjekt<IStandortVm> ret = null;
			try
			{
				IStandortVm vm = m_UnityContainer.Resolve<IStandortVm>();
				vm.Id = p_StandortM.Id;
				// Coordinates are formatted with the current UI culture, so 52.5 becomes "52,5"
				// under a German culture.
				vm.Laengengrad = p_RohdatenM.Laengengrad.ToString(CultureInfo.CurrentUICulture);
				vm.Breitengrad = p_RohdatenM.Breitengrad.ToString(CultureInfo.CurrentUICulture);
				vm.Names = new Dictionary<string, string>(p_StandortM.Names);
				// Only the values are kept, in the dictionary's enumeration order; the keys are
				// dropped.
				vm.Einstrahlungen = new List<double>(p_RohdatenM.Einstrahlungen.Values);

				ret = m_AntwortHelperService.GetAntwortObjekt(true, vm);
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IStandortVm>(ex, Category.Warn);
			}
			return ret;
		}

		public IAntwortObjekt<IRohdatenM> GetRohdaten(string p_RohdatenId)
		{
			IAntwortObjekt<IRohdatenM> ret;
			try
			{
				var rohdaten =
					m_StandortProjekt.RohdatenListe.Where(r => String.Equals(r.Id, p_RohdatenId))
						.Select(r => new RohdatenM()
							{
								Id = r.Id,
								Breitengrad = r.Breitengrad,
								Laengengrad = r.Laengengrad,
								HNN = r.HNN,
								Temperaturzone = r.Temperaturzone,
								Truebungszone = r.Truebungszone,
								Zeitzone = r.Zeitzone,
								Einstrahlungen = new Dictionary<int, double>(r.Einstrahlungen),
								Temperaturen = new Dictionary<int, double>(r.Temperaturen)
							});
				// The query is deferred and runs again for Count and for Single; zero or several
				// entries with the id give a failed answer instead of an exception.
				if (rohdaten.Count() != 1)
				{
					ret = m_AntwortHelperService.GetAntwortObjekt<IRohdatenM>(false, null);
				}
				else
				{
					var rohdatenM = rohdaten.Single();

					ret = m_AntwortHelperService.GetAntwortObjekt<IRohdatenM>(true, rohdatenM);
				}
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IRohdatenM>(ex, Category.Warn);
			}

			return ret;
		}

		public IAntwortObjekt<IKategorieM> GetLandByKategorieId(string p_KategorieId)
		{
			IAntwortObjekt<IKategorieM> ret;
			try
			{
				// Walks up from the given category until reaching one whose parent is a continent.
				// Example: city C under country L under continent K; C's parent L is no continent,
				// so the loop moves to L, whose parent K is, and L is returned.
				var kontinente = m_StandortProjekt.KategorieListe.Where(k => string.IsNullOrEmpty(k.ParentId)).ToList();

				var kategorie = m_StandortProjekt.KategorieListe.Where(k => string.Equals(k.Id, p_KategorieId)).SingleOrDefault();
				if (kategorie != null)
				{
					if (kontinente.Any())
					{
						// For a continent itself the walk looks up its empty parent id, finds
						// nothing, and the method returns a failed answer.
						while (kategorie != null && !kontinente.Where(p_C => string.Equals(p_C.Id, kategorie.ParentId)).Any())
						{
							kategorie = m_StandortProjekt.KategorieListe.Where(k => string.Equals(k.Id, kategorie.ParentId)).SingleOrDefault();
						}

						if (kategorie != null)
						{
							var land = m_UnityContainer.Resolve<IKategorieM>();
							land.Id = kategorie.Id;
							land.Names = new Dictionary<string, string>(kategorie.Names);
							land.ParentId = kategorie.ParentId;
							ret = m_AntwortHelperService.GetAntwortObjekt(true, land);
						}
						else
						{
							ret = m_AntwortHelperService.GetAntwortObjekt<IKategorieM>(false, null);
						}
					}
					else
					{
						// When the project has no root categories, the requested category itself
						// is returned.
						var kont = m_UnityContainer.Resolve<IKategorieM>();
						kont.Id = kategorie.Id;
						kont.Names = new Dictionary<string, string>(kategorie.Names);
						kont.ParentId = kategorie.ParentId;

						ret = m_AntwortHelperService.GetAntwortObjekt(true, kont);
					}
				}
				else
				{
					ret = m_AntwortHelperService.GetAntwortObjekt<IKategorieM>(false, null);
				}
			}
			catch (Exception ex)
			{
				ret = m_AntwortHelperService.GetAntwortObjekt<IKategorieM>(ex, Category.Exception);
			}
			return ret;
		}

		public void StandorteNeuladen()
		{
			// Rereads the file and clears the caches only if that read succeeds.
			Einlesen(true);
		}
	}
}
