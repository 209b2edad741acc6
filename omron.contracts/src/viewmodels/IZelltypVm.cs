/*
 * Cell type entry: a settable TextKey and a read-only display Name.
 */
namespace omron.contracts.viewmodels
{
    using System.ComponentModel;

    public interface IZelltypVm : INotifyPropertyChanged
    {
        string TextKey { get; set; }

        string Name { get; }

    }


}
