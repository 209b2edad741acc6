/*
 * Carries three settable doubles for one result, the scalar counterparts of the arrays with the
 * same names in ZeitschritteRueckgabe.
 */
namespace Galnelio.WetterdatenSynthese.Data
{
    class Einstrahlungsdaten
    {
        public double RefkletiertSchiefeEbende
        {
            get;
            set;
        }
        public double DiffusSchiefeEbende
        {
            get;
            set;
        }
        public double GesamtSchiefeEbende
        {
            get;
            set;
        }
    }
}
