/*
 * Holds an observable MPPT list, which raises change notifications for bound views, plus a
 * temperature Min/Max pair.
 */
using System;
using System.Collections.ObjectModel;

namespace omron.contracts.models
{
    public interface IErgebnisVerschaltungM
    {
        ObservableCollection<IMpptM> MpptListe   { get; set; }
        Double                       TemperaturMin { get; set; }
        Double                       TemperaturMax { get; set; }
    }
}
