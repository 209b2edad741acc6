/*
 * Collects region names as public string constants, each value spelled exactly like its field, so
 * code that registers regions and code that targets them share one spelling.
 */
using System;

namespace omron.contracts
{
    public static class Regions
    {
        /// <summary>
        /// Because these are const, their values are compiled into every assembly that reads them,
        /// so changing a value here needs those assemblies rebuilt or they keep the old string.
        /// </summary>
        public const String MainRegion = "MainRegion";
        public const String HilfeRegion = "HilfeRegion";
        public const String UebersichtRegion = "UebersichtRegion";
        public const String HauptMenueRegion = "HauptMenueRegion";
        public const String WechselrichterDatenblattRegion = "WechselrichterDatenblattRegion";
        public const String GeneratorRegion = "GeneratorRegion";
        public const String NachverschaltungsRegion = "NachverschaltungsRegion";
        public const String ErgebnisRegion = "ErgebnisRegion";
        public const String ErgebnisVerschaltungMpptRegion = "ErgebnisVerschaltungMpptRegion";
        public const String ErgebnisProjektRegion = "ErgebnisProjektRegion";
        public const String MenueRegion = "MenueRegion";
        public const String ModulverwaltungMainRegion = "ModulverwaltungMainRegion";
        public const String UpdateMainRegion = "UpdateMainRegion";
        public const String FlaggenRegion = "FlaggenRegion";
    }
}
