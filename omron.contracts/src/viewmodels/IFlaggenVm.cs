/*
 * Declares a view model that exposes the cultures as an ICollectionView for binding.
 */
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IFlaggenVm : INotifyPropertyChanged
  {
    ICollectionView CulturesView { get; }
  }
}
