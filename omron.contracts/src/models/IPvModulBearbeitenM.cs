/*
 * Holds editable module fields with change notification through INotifyPropertyChanged. Its
 * voltage and current names lack the Stc suffix that IPvModulM uses.
 */
using System;
using System.ComponentModel;

namespace omron.contracts.models
{
    public interface IPvModulBearbeitenM : INotifyPropertyChanged
    {
        String ArtNr { get; set; }
        String Hersteller { get; set; }
        String Name { get; set; }
        Double MppLeistungW { get; set; }
        Double MppSpannungV { get; set; }
        Double MppStromA { get; set; }
    }
}
