/*
 * Same design-time pattern as the first sample source, for the second sample folder. The
 * constructor tries to apply its own XAML resource to this instance, which populates the exposed
 * inverter collection. Loading happens only if the resource stream exists. Every exception is
 * discarded, so a missing or broken resource leaves an empty collection instead of failing the
 * designer.
 */
using System;
using System.Windows;

namespace Expression.Blend.SampleData.SampleDataSource1
{
    public class SampleDataSource1 : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName) => PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));

        private WechselrichterCollection _WechselrichterCollection = new WechselrichterCollection();

        public SampleDataSource1()
        {
            try
            {
                Uri resourceUri = new Uri("/Omron.Wechselrichter;component/SampleData/SampleDataSource1/SampleDataSource1.xaml", UriKind.Relative);
                // The load is skipped when no stream is found; failures either here or inside
                // LoadComponent end in the empty catch.
                if (Application.GetResourceStream(resourceUri) != null)
                {
                    Application.LoadComponent(this, resourceUri);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Specialized collection of type 'Wechselrichter'
        /// </summary>
        public WechselrichterCollection WechselrichterCollection
        {
            // This returns the single instance created with the field; there is no setter.
            get { return _WechselrichterCollection; }
        }
    }

    /// <summary>
    /// An observable list, so bindings see items added during the XAML load.
    /// </summary>
    public class WechselrichterCollection : System.Collections.ObjectModel.ObservableCollection<WechselrichterCollectionItem>
    {
        public WechselrichterCollection() : base() { }
    }
}
