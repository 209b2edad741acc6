/*
 * Keeps one bindable record of a bool, a string and three doubles, and reports each real change
 * through INotifyPropertyChanged. A setter writes its backing field and calls OnPropertyChanged
 * with the literal property name only when the value differs, so bindings refresh once per actual
 * change. Those literal names must match the property names exactly, because listeners match on
 * the string. Each instance holds its own fields, and nothing needs to be called first.
 */
using System.ComponentModel;

namespace Expression.Blend.SampleData.SampleDataSource1
{
    public class WechselrichterCollectionItem : INotifyPropertyChanged
    {
        #region INotifyPropertyChanged event
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Notifies a subscriber whenever a change is made to the value of a property.
        /// </summary>
        /// <param name="propertyName">The name of the property that's changed.</param>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Without subscribers the event is null, so this check prevents a
            // NullReferenceException when a value is set before any binding attaches.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion


        private bool _Property1;
        public bool Property1
        {
            get
            {
                return _Property1;
            }

            set
            {
                if (_Property1 != value)
                {
                    _Property1 = value;
                    OnPropertyChanged("Property1");
                }
            }
        }

        /// <summary>
        /// The empty-string default means a reader gets "" rather than null until a value is
        /// assigned. The comparison is by content, so an equal string raises nothing.
        /// </summary>
        private string _Property2 = string.Empty;
        public string Property2
        {
            get
            {
                return _Property2;
            }

            set
            {
                if (_Property2 != value)
                {
                    _Property2 = value;
                    OnPropertyChanged("Property2");
                }
            }
        }

        private double _Property3 = 0.0;
        public double Property3
        {
            get
            {
                return _Property3;
            }

            set
            {
                if (_Property3 != value)
                {
                    _Property3 = value;
                    OnPropertyChanged("Property3");
                }
            }
        }

        private double _Property4 = 0.0;
        public double Property4
        {
            get
            {
                return _Property4;
            }

            set
            {
                if (_Property4 != value)
                {
                    _Property4 = value;
                    OnPropertyChanged("Property4");
                }
            }
        }

        private double _Property5 = 0.0;
        public double Property5
        {
            get
            {
                return _Property5;
            }

            set
            {
                // Because NaN never equals itself, storing NaN here passes the check on every
                // assignment and notifies each time.
                if (_Property5 != value)
                {
                    _Property5 = value;
                    OnPropertyChanged("Property5");
                }
            }
        }
    }
}
