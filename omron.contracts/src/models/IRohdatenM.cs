/*
 * Same fields as IRohdaten, without XML serialization. Its value maps are typed IDictionary, so
 * any dictionary implementation fits, while IRohdaten requires Dictionary.
 */
using System;
using System.Collections.Generic;

namespace omron.contracts.models
{
    public interface IRohdatenM
    {
        String               Id              { get; set; }
        Double               Breitengrad     { get; set; }
        Double               Laengengrad     { get; set; }
        Double               HNN             { get; set; }
        String               Zeitzone        { get; set; }
        String               Truebungszone   { get; set; }
        String               Temperaturzone  { get; set; }
        IDictionary<int,Double> Einstrahlungen  { get; set; }
        IDictionary<int, Double> Temperaturen    { get; set; }
    }
}
