using System.Collections.Generic;
using omron.contracts.models;

namespace omron.verwaltung.models
{
    /// <summary>
    /// Kategorie der Standorte (Kontinent, Land, Region) mit Namen je Sprache.
    /// </summary>
    public class KategorieM : IKategorieM
    {
        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public KategorieM()
        {
            Id = string.Empty;
            ParentId = string.Empty;
            Names = new Dictionary<string, string>();
        }

        public string Id { get; set; }

        public string ParentId { get; set; }

        public IDictionary<string, string> Names { get; set; }
    }
}
