using System.Collections.Generic;
using omron.contracts.models;

namespace omron.verwaltung.models
{
    /// <summary>
    /// Standort mit Verweis auf seine Kategorie und seine Wetterdaten.
    /// </summary>
    public class StandortM : IStandortM
    {
        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public StandortM()
        {
            Id = string.Empty;
            RohdatenId = string.Empty;
            KategorieId = string.Empty;
            Names = new Dictionary<string, string>();
        }

        public string Id { get; set; }

        public string RohdatenId { get; set; }

        public string KategorieId { get; set; }

        public IDictionary<string, string> Names { get; set; }
    }
}
