/*
 * Turns the inverter catalogue from the management service into view models for the UI.
 * GetWechselrichter resolves the site's country, narrows the catalogue by country approvals and
 * converts each entry through the two private mapping methods. The result is wrapped in a response
 * object. LadeWechselrichterFilter builds on that result and creates one filter per distinct MPPT
 * count, cached per site in shared fields. The selected filter is only stored between the Set and
 * Get calls, and saving and loading selected inverters go straight to the management service.
 */
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Unity;
using omron.contracts.antwort;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using Galnelio.Artikel;
using Galnelio.Artikel.Data;
using Galnelio.Common;
using Galnelio.Common.Data;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace omron.wechselrichter.services
{
    internal class WechselrichterOberflaecheService : IWechselrichterOberflaecheService
    {
        #region Private Felder

        private readonly IUnityContainer m_Container;
        private readonly IAntwortHelperService m_AntwortHelperService;
        private readonly IVerwaltungsService m_VerwaltungsService;
        /// <summary>
        /// Cache pair: the list and the site id it was built for are always replaced together in
        /// LadeWechselrichterFilter.
        /// </summary>
        private ObservableCollection<IWechselrichterFilterVm> m_WrFilter;
        private string m_WrFilterStandortId;
        /// <summary>
        /// Null until SetCurrentWechselrichterFilter is called.
        /// </summary>
        private IWechselrichterFilterVm m_WechselrichterFilterVm;

        #endregion

        #region Konstruktor

        public WechselrichterOberflaecheService(IUnityContainer p_Container, IAntwortHelperService p_AntwortHelperService, IVerwaltungsService p_VerwaltungsService)
        {
            m_Container = p_Container;
            m_AntwortHelperService = p_AntwortHelperService;
            m_VerwaltungsService = p_VerwaltungsService;
        }

        #endregion

        #region Interface IWechselrichterService

        /// <summary>
        /// The model is resolved from the container and given an empty country list before it is
        /// returned.
        /// </summary>
        public IWechselrichterOberflaecheM GetModel()
        {
            IWechselrichterOberflaecheM wechselrichterOberflaecheM = m_Container.Resolve<IWechselrichterOberflaecheM>();
            wechselrichterOberflaecheM.LaenderListe = new ObservableCollection<string>();
            return wechselrichterOberflaecheM;
        }

        public IAntwortObjekt<ObservableCollection<IWechselrichterVm>> GetWechselrichter(string p_StandortId)
        {
            IAntwortObjekt<ObservableCollection<IWechselrichterVm>> antworteWechselrichter;
            List<Galnelio.Artikel.Wechselrichter> liste;
            // Stays null if either the site lookup or the country lookup fails, and in that case
            // the whole catalogue is used unfiltered.
            CultureInfo culture = null;
            IStandortService standortService = m_Container.Resolve<IStandortService>();
            IAntwortObjekt<IStandortM> antwortStandort = standortService.GetStandortById(p_StandortId);
            if (antwortStandort.Erfolgreich)
            {
                IAntwortObjekt<IKategorieM> antwortLand = standortService.GetLandByKategorieId(antwortStandort.Daten.KategorieId);
                if (antwortLand.Erfolgreich)
                {
                    // The country category's Id is used as the culture name.
                    culture = new CultureInfo(antwortLand.Daten.Id);
                }
            }
            if (culture == null)
            {
                liste = m_VerwaltungsService.GetWechselrichterDatenbank();
            }
            else
            {
                // Since && binds tighter than ||, an inverter is kept when it is approved for this
                // culture and has some approved entry, or when it has some unapproved entry and no
                // entry for this culture at all. Example: with approvals {de: true, fr: false},
                // culture de is kept by the first clause and it by the second, while fr is
                // dropped. An inverter whose entries are all approved but lack this culture is
                // dropped, and so is one with no entries.
                liste = m_VerwaltungsService.GetWechselrichterDatenbank().
                    Where(x => x.Laenderfreigabe.Any(y => y.Value.Freigegeben) && x.Laenderfreigabe.Any(z => z.Key.Equals(culture) && z.Value.Freigegeben) || (x.Laenderfreigabe.Any(y => !y.Value.Freigegeben) && !x.Laenderfreigabe.ContainsKey(culture))).ToList();
            }
            // Conversion errors, such as a missing MPPT entry, become a failed response with Warn
            // category instead of propagating.
            try
            {
                ObservableCollection<IWechselrichterVm> Wrliste = new ObservableCollection<IWechselrichterVm>();
                foreach (IWechselrichterVm wrVm in liste.Select(ConvertSolsWechselrichterToWechselrichterViewModel))
                {
                    Wrliste.Add(wrVm);
                }
                antworteWechselrichter = m_AntwortHelperService.GetAntwortObjekt(true, Wrliste);
            }
            catch (Exception exp)
            {
                antworteWechselrichter = m_AntwortHelperService.GetAntwortObjekt<ObservableCollection<IWechselrichterVm>>(exp, Category.Warn);
            }
            return antworteWechselrichter;
        }

        public void SpeicherAusgewaehlteWechselrichter(List<IWechselrichterVm> p_WechselrichterListe)
        {
            if (p_WechselrichterListe == null)
            {
                return;
            }
            m_VerwaltungsService.SpeichereWechselrichter(p_WechselrichterListe.Select(p_WechselrichterVm => p_WechselrichterVm.GetModel()).ToList());
        }

        public List<IWechselrichterM> LadeWechselrichter()
        {
            return m_VerwaltungsService.LadeWechselrichter();
        }
 
        public ObservableCollection<IWechselrichterFilterVm> LadeWechselrichterFilter(string p_StandortId)
        {
            // The list is built once per site id; a call with another site builds it anew. An
            // empty result is cached too, so a failed load is not retried for the same site.
            if (m_WrFilter == null || m_WrFilterStandortId != p_StandortId)
            {
                m_WrFilter = new ObservableCollection<IWechselrichterFilterVm>();
                m_WrFilterStandortId = p_StandortId;

                IAntwortObjekt<ObservableCollection<IWechselrichterVm>> antwortWechselrichter = GetWechselrichter(p_StandortId);

                if (!antwortWechselrichter.Erfolgreich ||
                    antwortWechselrichter.Daten == null ||
                    antwortWechselrichter.Daten.Count == 0)
                    return m_WrFilter;

                // Example: MPPT counts "2", "1", "2", "3" give 1, 2, 3 after Distinct and Sort, so
                // three filters are created in ascending order.
                List<int> anzahlMppt = antwortWechselrichter.Daten.Select(p_Wr => int.Parse(p_Wr.AnzahlMppt)).Distinct().ToList();

                anzahlMppt.Sort();
                foreach (int zahl in anzahlMppt)
                {
                    IWechselrichterFilterVm filter = m_Container.Resolve<IWechselrichterFilterVm>();
                    filter.Id = zahl;
                    // Both lambdas capture this iteration's filter and read filter.Id when
                    // invoked, so a later change to Id changes the name and the predicate as well.
                    filter.NameFunction = () => filter.Id.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    filter.Filter = p_Wr =>
                    {
                        IWechselrichterVm wr = p_Wr as IWechselrichterVm;
                        // Objects that are not inverter view models never match.
                        return wr != null && int.Parse(wr.AnzahlMppt) == filter.Id;
                    };

                    m_WrFilter.Add(filter);
                }
            }

            return m_WrFilter;
        }

        public IWechselrichterFilterVm GetCurrentWechselrichterFilter()
        {
            return m_WechselrichterFilterVm;
        }

        public void SetCurrentWechselrichterFilter(IWechselrichterFilterVm p_WechselrichterFilterVm)
        {
            m_WechselrichterFilterVm = p_WechselrichterFilterVm;
        }

        #endregion

        #region Private Methoden

        /// <summary>
        /// Maps one catalogue entry onto a fresh model with Checked set to false. The voltage and
        /// generator power limits come only from the first MPPT, so the entry needs at least one.
        /// Any technology other than TRAFOLOS counts as galvanic isolation.
        /// </summary>
        private IWechselrichterM ConvertSolsWechselrichterToWechselrichterM(Galnelio.Artikel.Wechselrichter p_SolSWechselrichter)
        {
            IWechselrichterM model = m_Container.Resolve<IWechselrichterM>();
            model.AnzahlMppt = p_SolSWechselrichter.MppTAnzahl;
            model.Checked = false;
            model.Artikelnummer = p_SolSWechselrichter.Artikelnummer.ArtikelnummerSolS;
            model.DcStromMax = p_SolSWechselrichter.IDCMax.Wert;
            model.Einspeisephasen = p_SolSWechselrichter.EinspeisephasenAnzahl;
            model.GalvanischeTrennung = p_SolSWechselrichter.WechselrichterTechnologie != Galnelio.Typ.WechselrichterTechnologie.TRAFOLOS;
            model.LeerlaufspannungMax = p_SolSWechselrichter.Mppt[0].UMax.Wert;
            model.MppSpannungMax = p_SolSWechselrichter.Mppt[0].MPPBereich.UmppMax.Wert;
            model.MppSpannungMin = p_SolSWechselrichter.Mppt[0].MPPBereich.UmppMin.Wert;
            model.Nennleistung = p_SolSWechselrichter.PACNenn.Wert;
            model.Nennspannung = p_SolSWechselrichter.UAC.UNenn.Wert;
            model.PvGeneratorLeistungMax = p_SolSWechselrichter.Mppt[0].PMax.Wert;
            model.Schutzart = p_SolSWechselrichter.Aufstellort.Schutzart;
            model.Name = p_SolSWechselrichter.Beschreibung[Galnelio.Typ.Beschreibungsart.BESCHREIBUNG].getText();
            model.WirkungsgradEurop = p_SolSWechselrichter.Europaeischerwirkungsgrad.Wert;
            model.WirkungsgradMax = p_SolSWechselrichter.Maxwirkungsgrad.Wert;
            model.HatDcFreischalter = p_SolSWechselrichter.IntegrierterDCFreischalter;
            return model;
        }

        /// <summary>
        /// This is the selector GetWechselrichter applies to every catalogue entry; the resolved
        /// view model is filled with the converted model.
        /// </summary>
        private IWechselrichterVm ConvertSolsWechselrichterToWechselrichterViewModel(Galnelio.Artikel.Wechselrichter p_SolSWechselrichter)
        {
            IWechselrichterVm viewModel = m_Container.Resolve<IWechselrichterVm>();
            viewModel.FuelleModel(ConvertSolsWechselrichterToWechselrichterM(p_SolSWechselrichter));
            return viewModel;
        }

        #endregion
    }
}
