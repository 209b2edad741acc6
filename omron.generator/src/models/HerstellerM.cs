/*
 * Auto-property record of a module maker implementing IHerstellerM; the tests choose makers by Id.
 */
using System;
using omron.contracts.models;

namespace omron.generator.models
{
    /// <summary>
    /// Datenmodell eines PV-Modulherstellers.
    /// </summary>
    public class HerstellerM : IHerstellerM
    {
        public String Id { get; set; }

        public String Name { get; set; }
    }
}
