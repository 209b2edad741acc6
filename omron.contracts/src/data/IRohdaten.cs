/*
 * Describes XML-serializable location data: coordinates, HNN, three zone strings and two
 * dictionaries of doubles keyed by int.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IRohdaten : IXmlSerializable
    {
        String               Id              { get; set; }
        Double               Breitengrad     { get; set; }
        Double               Laengengrad     { get; set; }
        Double               HNN             { get; set; }
        String               Zeitzone        { get; set; }
        String               Truebungszone   { get; set; }
        String               Temperaturzone  { get; set; }
        /// <summary>
        /// The int key range is not fixed here, and reading a missing key through the Dictionary
        /// indexer throws KeyNotFoundException.
        /// </summary>
        Dictionary<int, double> Einstrahlungen  { get; set; }
        Dictionary<int, double> Temperaturen    { get; set; }
    }
}
