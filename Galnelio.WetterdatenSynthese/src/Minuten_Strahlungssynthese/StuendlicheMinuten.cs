/*
 * Spreads one hourly global horizontal irradiance value over the minutes of that hour and splits
 * each minute into diffuse and direct parts. A first pass computes the sun position per minute,
 * builds an extraterrestrial limit and a clear-sky value, and weights that clear-sky value by the
 * minute's clearness factor from p_kmins. A second pass rescales these weighted values so their
 * mean matches the hourly value, caps them and then applies diff_fraction2.
 */
using System;
using System.Runtime.CompilerServices;
using Galnelio.WetterdatenSynthese.Data;

namespace Galnelio.WetterdatenSynthese.Minuten_Strahlungssynthese
{
    static class StuendlicheMinuten
    {
        /// <summary>
        /// Verteilt den Stundenwert der Globalstrahlung auf die minütlichen Simulationsdaten.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static StuendlicheMinuten_Data getStuendlicheMinuten(double[] p_kmins, double p_G_G_hor_global, double p_Breitengrad, double p_Laengengrad, double p_Zeitzone,
                                                  double p_HoeheUeberNormalNull, Truebungszone p_Truebungszone, FourierKoeffizienten p_TruebungFourier,
                                                  int p_Tag, double p_Stunde)
        {   
            StuendlicheMinuten_Data stundenset = new StuendlicheMinuten_Data();
            double Summe_Strahlung = 0;

            stundenset.Tag = p_Tag;
            stundenset.Stunde = p_Stunde;

            double[] Clear_Sky_min = new double[Konstanten.MinutenProStunde];
            for (int i = 0; i < Konstanten.MinutenProStunde; i++)
            {
                // sonnenposition berechnen
                SonnenStandData solar;
                // Each minute is evaluated at its end: i = 0 gives p_Stunde + 1/60 and i = 59
                // gives p_Stunde + 1, so the last minute falls on the next full hour.
                solar = SonnenStand.Berechnung(p_Breitengrad, p_Laengengrad, p_Zeitzone, p_Tag, p_Stunde + (i + 1) / 60.0);
                stundenset.sonnenstand[i] = solar;

                //clear sky berechnen

                if (solar.Sonnenhoeh > 0)
                {
                    double Horizontalstrahlung;
                    Horizontalstrahlung = extraterrestrischen_Horizontalstrahlung.BerechneStundenwert(solar.Sonnenhoeh, p_Tag);
                    // The factor 1000 brings this limit to the same scale as the hourly input,
                    // which is also multiplied by 1000 at rescaling.
                    Horizontalstrahlung *= 1000;
                    Clear_Sky_min[i] = Horizontalstrahlung;

                    Clear_Sky_Stuendlich_Data clearSkyStunde;
                    clearSkyStunde = Clear_Sky.Clear_Sky_Stuendlich(p_Truebungszone, p_TruebungFourier, p_HoeheUeberNormalNull, solar.Sonnenhoeh, p_Tag, Clear_Sky_min[i]);

                    // Minutes with the sun at or below the horizon skip this and do not add to the
                    // sum, so they stay zero after rescaling.
                    stundenset.G_G_hor_minute[i] = p_kmins[i] * clearSkyStunde.G_G_clear_hor_global;
                    Summe_Strahlung += stundenset.G_G_hor_minute[i];
                }
                else
                {
                    stundenset.G_G_hor_minute[i] = 0;
                }
            }

            int minute;

            for (minute = 0; minute < Konstanten.MinutenProStunde; minute++)
            {
                if (Summe_Strahlung > 0 && stundenset.G_G_hor_minute[minute] > 0)
                {
                    //auf den Stundenwert skalieren
                    stundenset.G_G_hor_minute[minute] = p_G_G_hor_global * 1000 / (Summe_Strahlung / Konstanten.MinutenProStunde) * stundenset.G_G_hor_minute[minute];

                    //nicht über der extraterrestrischen Strahlung
                    if (stundenset.G_G_hor_minute[minute] > Clear_Sky_min[minute])
                    {
                        // After capping, the minute mean can fall below the hourly value.
                        stundenset.G_G_hor_minute[minute] = Clear_Sky_min[minute];
                    }

                    stundenset.G_G_diff_hor_minute[minute] = diff_fraction2(p_kmins[minute]) * stundenset.G_G_hor_minute[minute];
                    // Direct is the remainder, so diffuse plus direct equals the capped global
                    // value.
                    stundenset.G_G_dir_hor_minute[minute] = stundenset.G_G_hor_minute[minute] - stundenset.G_G_diff_hor_minute[minute];
                }
            }

            return stundenset;
        }

        /// <summary>
        /// Diffuse Fractionsumrechnung
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double diff_fraction2(double p_kh)
        {
            // Up to 0.22 the diffuse fraction falls linearly, reaching 1 - 0.0198 = 0.9802 at
            // 0.22.
            if (p_kh <= 0.22)
            {
                return 1 - 0.09 * p_kh;
            }
            else if (p_kh > 0.22 && p_kh < 0.98)
            {
                return 0.9511 - 0.1604 * p_kh + 4.388 * Math.Pow(p_kh, 2) - 16.638 * Math.Pow(p_kh, 3) + 12.336 * Math.Pow(p_kh, 4);
            }
            else if (p_kh >= 0.98)
            {
                // Clearness factors of 0.98 and above keep a constant diffuse fraction of 0.66.
                return 0.66;
            }
            else
            {
                // Reached only when p_kh is NaN, because every other value satisfies one of the
                // comparisons above.
                return 0;
            }
        }

    }
}
