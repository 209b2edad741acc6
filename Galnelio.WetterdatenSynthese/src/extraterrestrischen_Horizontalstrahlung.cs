/*
 * Computes extraterrestrial radiation on a horizontal surface at three scales. The hourly value
 * comes from sun elevation and day of year. The daily value adds up hourly values, using
 * SonnenStand for each hour's elevation. The monthly value adds up daily values after working out
 * the month's starting day of year.
 */
namespace Galnelio.WetterdatenSynthese
{
    #region namespaces, usings

    using System;
    using System.Runtime.CompilerServices;

    #endregion

    internal static class extraterrestrischen_Horizontalstrahlung
    {
        #region methods

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double BerechneStundenwert(double p_Sonnenhoehe, int p_TagImJahr)
        {
            // The eccentricity factor varies the solar constant by ±3.3% over the year. The sine
            // of the elevation (converted from degrees to radians) projects it onto the
            // horizontal; 30° gives a factor of 0.5. The result is divided by 1000.
            return Konstanten.Solarkonstante * (1d + 0.033 * Math.Cos((2 * Konstanten.PI / Konstanten.AnzahlTageImJahr) * p_TagImJahr)) * Math.Sin(p_Sonnenhoehe * Konstanten.PI_Durch_180) / 1000d;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double BerechneTagesWert(double p_GeoBreite_grad, double p_GeoLaenge_grad, double p_Zeitzone, int p_Tag)
        {
            double Ergebnis = 0d;

            // Hours are sampled once each, from 1 up to AnzahlStundenAmTag inclusive.
            for (int StundeAmTag = 1; StundeAmTag <= Konstanten.AnzahlStundenAmTag; StundeAmTag++)
            {
                // ermitteln der ws-Energie zum errechneten Zeitpunkt
                SonnenStandData Sonnenstand = SonnenStand.Berechnung(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag, StundeAmTag);
                // At zero or negative elevation the sine is not positive, so those hours are
                // skipped rather than subtracted.
                if (Sonnenstand.Sonnenhoeh > 0d)
                {   // die Sonne steht über dem Horizont --> sie hat Scheinbar also eine entsprechende Energie
                    Ergebnis += BerechneStundenwert(Sonnenstand.Sonnenhoeh, p_Tag);
                }
            }

            return Ergebnis;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double BerechneMonatswert(double p_GeoBreite_grad, double p_GeoLaenge_grad, double p_Zeitzone, int p_Monat)
        {
            double Ergebnis = 0d;

            int ErstesDatuImJahr = 0;

            // For example, p_Monat = 3 adds the lengths of months 1 and 2; p_Monat = 1 leaves the
            // offset at 0.
            for (int Monat = 1; Monat < p_Monat; Monat++)
            {
                ErstesDatuImJahr += Functions.GetTageImMonat(Monat);
            }

            for (int TagimMonat = 1; TagimMonat <= Functions.GetTageImMonat(p_Monat); TagimMonat++)
            {
                // ermitteln der ws-Energie zum errechneten Zeitpunkt
                Ergebnis += BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, ErstesDatuImJahr + TagimMonat);
            }

            return Ergebnis;
        }

        #endregion
    }
}
