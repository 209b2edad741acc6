/*
 * Handles single-inverter requests: it resolves an empty inverter model, parses numbers with a
 * fallback value, and opens a datasheet by searching the management service's catalogue for an
 * article number.
 */
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.services;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace omron.wechselrichter.services
{
    class WechselrichterService : IWechselrichterService
    {
        #region Felder

        private readonly IUnityContainer m_Container;
        private readonly IVerwaltungsService m_VerwaltungsService;
        #endregion
        public WechselrichterService(IUnityContainer p_Container, IVerwaltungsService p_VerwaltungsService)
        {
            m_Container = p_Container;
            m_VerwaltungsService = p_VerwaltungsService;
        }

        public IWechselrichterM GetModel()
        {
            return m_Container.Resolve<IWechselrichterM>();
        }

        public double StringToDouble(string p_String, double p_Defaultvalue)
        {

            // This overload parses with the current culture. Example: null or "abc" returns
            // p_Defaultvalue.
            if (double.TryParse(p_String, out double result))
            {
                return result;
            }
            return p_Defaultvalue;
        }

        public void ZeigeDatenblatt(string p_ArtNr, CultureInfo p_Culture)
        {
            List<Galnelio.Artikel.Wechselrichter> wrDatenbank = m_VerwaltungsService.GetWechselrichterDatenbank();
            // The first entry with a matching article number wins; with no match, nothing is
            // opened.
            Galnelio.Artikel.Wechselrichter wr = wrDatenbank.FirstOrDefault(p_wr => p_wr.Artikelnummer.ArtikelnummerSolS.Equals(p_ArtNr));
            if (wr != null)
            {
                // The container's "Datenblattlink" value, turned into a string, is the URL handed
                // to OpenUrl.
                m_VerwaltungsService.OpenUrl(wr.Container["Datenblattlink"].Value.ToString());
            }

        }
    }
}
