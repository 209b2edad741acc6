/*
 * Named inverter filter: an id, a Func that supplies the name text, and a Predicate<object> of the
 * type ICollectionView.Filter takes.
 */
namespace omron.contracts.viewmodels
{
    using System;
    using System.ComponentModel;

    public interface IWechselrichterFilterVm : INotifyPropertyChanged
    {
        int Id { get; set; }

        Func<string> NameFunction { get; set; }

        string Name { get; }

        Predicate<object> Filter { get; set; }
    }
}
