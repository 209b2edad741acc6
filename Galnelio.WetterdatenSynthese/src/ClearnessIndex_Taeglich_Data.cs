namespace Galnelio.WetterdatenSynthese
{
    /// <summary>
    /// One month's daily values; the three arrays are parallel by day and are not sized or checked
    /// against the month length here.
    /// </summary>
    class ClearnessIndex_Taeglich_Data
    {
        public int MonatIndex
        {
            get;
            set;
        }

        /// <summary>
        /// Daily clearness index per day of the month, at most 31 entries.
        /// </summary>
        public double[] kd_global_Taeglich_Im_Monat
        {
            get;
            set;
        }

        public double[] E_G_hor_day_global_ImMonat
        {
            get;
            set;
        }

        public double[] E_G_clear_hor_day_global
        {
            get;
            set;
        }

        /// <summary>
        /// Diese klasse definiert die Struktur des Objektes, welches für die monatliche Berechnung des täglichen Clear Sky Index verwendet wird.
        /// </summary>
        public ClearnessIndex_Taeglich_Data()
        {
        }
    }
}
