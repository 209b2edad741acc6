/*
 * Declares XML-serializable standort settings: Min/Max bound pairs, single values, boolean flags
 * and a CosPhiArt.
 */
using omron.contracts.enums;
using System;
using System.Xml.Serialization;


namespace omron.contracts.data
{
    public interface IGeneratorStandort : IXmlSerializable
    {
        String            StandortId                        { get; set; }
        Boolean           PhasenschieflastBeachten          { get; set; }
        /// <summary>
        /// Min and Max are separate properties, and nothing here enforces Min &lt;= Max, so callers
        /// and implementers must keep that order themselves.
        /// </summary>
        Double            ModultemperaturMin                { get; set; }
        Double            ModultemperaturMax                { get; set; }
        Double            PhasenschieflastGlobal            { get; set; }
        Double            CosPhi                            { get; set; }
        CosPhiArt         CosPhiArt                         { get; set; }
        Double            LeistungsverhaeltnisMin           { get; set; }
        Double            LeistungsverhaeltnisMax           { get; set; }
        Boolean           DenmarkKp100LOnly                 { get; set; }
        /// <summary>
        /// EinstrahlungsAnpassung has its own Min and Max bounds, but the interface does not clamp
        /// the value into that range.
        /// </summary>
        Double            EinstrahlungsAnpassungMin         { get; set; }
        Double            EinstrahlungsAnpassungMax         { get; set; }
        Double            EinstrahlungsAnpassung            { get; set; }
    }
}
