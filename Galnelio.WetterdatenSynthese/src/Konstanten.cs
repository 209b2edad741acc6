/*
 * Holds compile-time constants shared across the weather-data synthesis code, covering calendar
 * counts, class counts, regression coefficients and index caps.
 */
namespace Galnelio.WetterdatenSynthese
{
    //###########################################################
    //  description: alle globalen Konstanten
    //###########################################################

    static class Konstanten
    {
        /// <summary>
        /// Equals 365 days times 24 hours, so it assumes the same non-leap year as
        /// AnzahlTageImJahr.
        /// </summary>
        public const int AnzahlStundenImJahr = 8760;
        /// <summary>
        /// Equals 8760 hours times 60 minutes.
        /// </summary>
        public const int AnzahlMinutenImJahr = 525600;
        public const int AnzahlTageImJahr = 365;            // Jahr ohne Schaltjahr      
        public const int AnzahlStundenAmTag = 24;
        public const int AnzahlMonateImJahr = 12;

        public const int AnzahlEinstrahlungsklassen = 1230;
        public const int AnzahlEinstrahlungsklassenErweitert = 1500;

        public const int AnzahlTageImMonatMaximal = 31;
        public const int MinutenProStunde = 60;

        public const double PI = 3.141592654;

        public const double Regressionskoeffizient_Europa_1_Ordung = 0.2653;
        public const double Regressionskoeffizient_Europa_2_Ordnung = 0.0041;

        public const double Correct = 1.0d;
        public const double Tolerance = 0.001d;

        /// <summary>
        /// Multiplying an angle in degrees by this gives radians; it uses the nine-decimal PI
        /// above, not Math.PI.
        /// </summary>
        public const double PI_Durch_180 = PI / 180;

        public const double Solarkonstante = 1367;
        public const double k0 = 0.2;
        public const double a1 = 1.09;
        public const double a2 = 0.27;

        /// <summary>
        /// The hourly cap is higher than the daily cap below.
        /// </summary>
        public const double MaximalerStuendlicherClearSkyIndex = 1.1999;
        public const double MaximalerTaeglicherClearSkyIndex = 1.05;

        public const double Autokorrelationskoeffizient = 0.800;
    }
}
