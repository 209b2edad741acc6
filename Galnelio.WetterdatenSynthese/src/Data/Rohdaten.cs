/*
 * Holds raw input for one coordinate pair: longitude, latitude and two double arrays of
 * irradiation and temperature values. The constructor gives both arrays the same length, so one
 * index addresses matching entries in each.
 */
namespace Galnelio.WetterdatenSynthese.Data
{
    public class Rohdaten : Interface.IRohdaten
    {
        #region Implementierung IRohdaten

        public double Laengengrad
        {
            set;
            get;
        }

        public double Breitengrad
        {
            set;
            get;
        }

        /// <summary>
        /// The public setters can swap in arrays of any length, so equal sizing holds only for the
        /// arrays the constructor allocates.
        /// </summary>
        public double[] Einstrahlungsdaten
        {
            set;
            get;
        }

        public double[] Temperaturwerte
        {
            set;
            get;
        }
        #endregion
        public Rohdaten()
        {
            // Twelve entries each, one per month; index 0 holds the first month.
            Einstrahlungsdaten = new double[Konstanten.AnzahlMonateImJahr];
            Temperaturwerte = new double[Konstanten.AnzahlMonateImJahr];
        }


    }
}
