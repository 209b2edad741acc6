/*
 * Location contract: an id, names by key, coordinates as text, a list of irradiation values and a
 * getter that returns irradiation as a number.
 */
using System.Collections.Generic;

namespace omron.contracts.viewmodels
{
    public interface IStandortVm
    {
        double GetEinstrahlung();

        string Id { get; set; }

        IDictionary<string, string> Names { get; set; }

        string Name { get;  }

        string Einstrahlung { get;  }

        string Breitengrad { get; set; }

        string Laengengrad { get; set; }

        IList<double> Einstrahlungen { get;  set; }
    }
}
