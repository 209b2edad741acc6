/*
 * Holds the generator page fields: Projektname, Ort, coordinates, Einstrahlung and the same
 * standort settings IGeneratorStandort declares, without XML serialization.
 */
using omron.contracts.enums;
using System;

namespace omron.contracts.models
{
    public interface IGeneratorOberflaecheM
    {
        String Projektname                 { get; set; }
        String Ort                         { get; set; }
        /// <summary>
        /// Phasenschieflast sits next to PhasenschieflastGlobal, while IGeneratorStandort has only
        /// the Global one.
        /// </summary>
        Double Phasenschieflast            { get; set; }
        Boolean PhasenschieflastBeachten   { get; set; }
        Double Einstrahlung                { get; set; }
        Double Breitengrad                 { get; set; }
        Double Laengengrad                 { get; set; }
        Double ModultemperaturMin          { get; set; }
        Double ModultemperaturMax          { get; set; }
        Double PhasenschieflastGlobal      { get; set; }
        /// <summary>
        /// IGeneratorStandort calls this CosPhiArt value CosPhiArt, but here it is named
        /// BlindleistungsFaktor, so copying between the two must map it by hand.
        /// </summary>
        CosPhiArt BlindleistungsFaktor     { get; set; }
        Double CosPhi                      { get; set; }
        Double LeistungsverhaeltnisMin     { get; set; }
        Double LeistungsverhaeltnisMax     { get; set; }
        Boolean DenmarkKp100LOnly          { get; set; }
        Double EinstrahlungsAnpassungMin   { get; set; }
        Double EinstrahlungsAnpassungMax   { get; set; }
        Double EinstrahlungsAnpassung      { get; set; }
    }
}
