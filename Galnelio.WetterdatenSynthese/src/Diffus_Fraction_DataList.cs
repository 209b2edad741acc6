/*
 * Collects the per-hour splitting results in a list, alongside two arrays with one slot per day of
 * the year. The arrays hold daily horizontal totals and the matching clear-sky totals.
 */
namespace Galnelio.WetterdatenSynthese
{
    internal class Diffus_Fraction_DataList
    {
        private System.Collections.Generic.List<Diffus_Fraction_Data> _StundenWerte;
        private double[] _E_G_hor_day_global;
        private double[] _E_G_clear_hor_day_global;
            
        public Diffus_Fraction_DataList()
        {                            
            StundenWerte = new System.Collections.Generic.List<Diffus_Fraction_Data>();
            // Both daily arrays are sized by Konstanten.AnzahlTageImJahr and start at zero.
            // StundenWerte starts empty and has no fixed size.
            E_G_hor_day_global = new double[Konstanten.AnzahlTageImJahr];
            E_G_clear_hor_day_global = new double[Konstanten.AnzahlTageImJahr];
        }

        public System.Collections.Generic.List<Diffus_Fraction_Data> StundenWerte
        {
            get { return _StundenWerte; }
            set { _StundenWerte = value; }
        }

        public double[] E_G_hor_day_global
        {
            get { return _E_G_hor_day_global; }
            set { _E_G_hor_day_global = value; }
        }

        public double[] E_G_clear_hor_day_global
        {
            get { return _E_G_clear_hor_day_global; }
            set { _E_G_clear_hor_day_global = value; }
        }
    }
}
