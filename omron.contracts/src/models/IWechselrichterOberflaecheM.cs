/*
 * Holds the selected Land string and an observable list of Land strings.
 */
using System;
using System.Collections.ObjectModel;

namespace omron.contracts.models
{
    public interface IWechselrichterOberflaecheM
    {
        String                     Land         { get; set; }
        ObservableCollection<String> LaenderListe { get; set; }
    }
}
