/*
 * Describes one XML-serializable Teilgenerator: module Hersteller and article number strings, the
 * module count, Neigung, Ausrichtung and the full module model.
 */
using System;
using System.Xml.Serialization;
using omron.contracts.models;

namespace omron.contracts.data
{
    public interface ITeilgenerator : IXmlSerializable
    {
        String   PvModulHersteller { get; set; }
        String   PvModulSolSArtNr  { get; set; }
        int      Modulanzahl       { get; set; }
        Double   Neigung           { get; set; }
        Double   Ausrichtung       { get; set; }
        IPvModulM Modul             { get; set; }
    }
}
