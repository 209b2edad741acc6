using System;
using System.Collections.ObjectModel;
using omron.contracts.models;

namespace omron.wechselrichter.models
{
    /// <summary>
    /// Datenmodell der Wechselrichteroberfläche: das Land des Standorts.
    /// </summary>
    public class WechselrichterOberflaecheM : IWechselrichterOberflaecheM
    {
        public String Land { get; set; }

        public ObservableCollection<String> LaenderListe { get; set; }
    }
}
