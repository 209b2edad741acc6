/*
 * Holds one Verschaltung's results, an IsExpanded flag, an Anzahl, an observable list of MPPT
 * inputs and its number; IAuslegungsService passes it through VerschalteNach and
 * SetVerschaltungInKombination.
 */
using System;
using System.Collections.ObjectModel;
using Galnelio.Auslegung;

namespace omron.contracts.models
{
    public interface IVerschaltungM
    {
        double PerformanceRation                          { get; set; }
        double Leistungsverhaeltnis                       { get; set; }
        double Jahresertrag                               { get; set; }
        Boolean IsExpanded                                { get; set; }
        int Anzahl                                        { get; set; }
        ObservableCollection<IMpptEingabeM> MpptListe     { get; set; }
        Verschaltung Verschaltung                         { get; set; }
        /// <summary>
        /// VerschaltungAlt holds a second Verschaltung beside the current one.
        /// </summary>
        Verschaltung                         VerschaltungAlt { get; set; }
        int VerschaltungsNummer { get; set; }
    }
}
