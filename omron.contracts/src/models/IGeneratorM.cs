/*
 * Holds one generator's Nummer, a label, module Hersteller and Typ strings, the IPvModulM itself,
 * ModulAnzahl, Neigung and Ausrichtung. Unlike ITeilgenerator, it is not XML-serializable.
 */
using System;

namespace omron.contracts.models
{
    public interface IGeneratorM
    {
        int    Nummer     { get; set; }

        String GeneratorBezeichnung { get; set; }
        String ModulHersteller       { get; set; }
        String ModulTyp              { get; set; }
        IPvModulM Modul               { get; set; }
        int    ModulAnzahl           { get; set; }
        Double Neigung               { get; set; }
        Double Ausrichtung           { get; set; }
    }
}
