/*
 * Splits a daily clearness index into hourly values for one day and one location. The public
 * method first computes the sun position and extraterrestrial horizontal radiation for every hour.
 * It then repeatedly asks the private generator for a set of hourly factors, each drawn around a
 * mean that depends on the daily index and the sun height, and chained to the previous daylight
 * hour. A set is accepted once its radiation-weighted mean lies within 3 % of the daily index,
 * after one shift per attempt if needed. The accepted factors are then corrected, capped by the
 * hourly clear-sky maximum, and turned into hourly global radiation and its ratio to clear-sky
 * radiation.
 */
using System;
using System.Linq;
using Galnelio.WetterdatenSynthese.Data;

namespace Galnelio.WetterdatenSynthese.ClearnessIndex
{
    internal static class ClearnessIndexStuendlich
    {
        /// <summary>
        /// Returns one result object whose per-hour arrays are indexed 0 to
        /// Konstanten.AnzahlStundenAmTag - 1, where index i is hour i + 1 as passed to
        /// SonnenStand.Berechnung. p_TaeglichenClearnesIndex must be nonzero, because the relative
        /// deviation divides by it.
        /// </summary>
        public static ClearnessIndex_Stuendlich_Data BerechneTaeglich_ClearnessIndex_Stuendlich(double p_GeoBreite_grad,
                                                                                                double p_GeoLaenge_grad,
                                                                                                double p_Zeitzone,
                                                                                                int p_Tag,
                                                                                                double p_HoeheNN,
                                                                                                Truebungszone p_Truebungszone,
                                                                                                FourierKoeffizienten p_TruebungFourier,
                                                                                                double p_TaeglichenClearnesIndex)
        {
            // Overwritten by every generated set; after the loop it holds the accepted factors
            // used for the final per-hour values.
            double[] KorrektorFactors = new double[Konstanten.AnzahlStundenAmTag];
            double Summe_FaktorZeitderExtraterrestrischenStrahlung = 0;
            // Daily index implied by the current factors; it is kept after the loop because
            // kh_corrected shifts every hour by the gap between the target and this value.
            double Clearnesindex_Tag_neu = 0;
            double Abweichung;

            ClearnessIndex_Stuendlich_Data Clearnessindex_Stuendlich = new ClearnessIndex_Stuendlich_Data();
            // Denominator for the generated daily index: the weighted sum of the hourly factors
            // divided by this total.
            double ExtraterrestrischeStrahlung_Tag = extraterrestrischen_Horizontalstrahlung.BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag);

            // Sun position and extraterrestrial radiation do not depend on the generated factors,
            // so they are computed once here and reused by every attempt and by the final loop.
            for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
            {
                Clearnessindex_Stuendlich.SonnenStand[i] = SonnenStand.Berechnung(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag, i + 1);
                Clearnessindex_Stuendlich.ExtraTerrestrischeHorizontalStahlung[i] = extraterrestrischen_Horizontalstrahlung.BerechneStundenwert((Clearnessindex_Stuendlich.SonnenStand[i]).Sonnenhoeh, p_Tag);
            }

            // Each pass draws a new set of factors; the loop ends only when that set, possibly
            // shifted once, reproduces the daily index within a relative 3 %.
            do
            {
                Summe_FaktorZeitderExtraterrestrischenStrahlung = 0;
                KorrektorFactors = berechneTemporaereStuendlicheClearnessindex(p_TaeglichenClearnesIndex, p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag, p_HoeheNN,
                                                                               p_Truebungszone, p_TruebungFourier);

                for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
                {
                    Summe_FaktorZeitderExtraterrestrischenStrahlung = Summe_FaktorZeitderExtraterrestrischenStrahlung + KorrektorFactors[i] * Clearnessindex_Stuendlich.ExtraTerrestrischeHorizontalStahlung[i];
                }

                // Weighted mean over the day: hours with factor 0, which had no clear-sky
                // radiation in the generator, add nothing.
                Clearnesindex_Tag_neu = Summe_FaktorZeitderExtraterrestrischenStrahlung / ExtraterrestrischeStrahlung_Tag;
                Abweichung = (Clearnesindex_Tag_neu - p_TaeglichenClearnesIndex) / p_TaeglichenClearnesIndex;

                // The square root of the square is the absolute value, so deviations of either
                // sign count.
                if (Math.Sqrt(Abweichung * Abweichung) > 0.03)
                {
                    // Example: with a target of 0.50 and a generated 0.55, Abweichung is 0.10,
                    // which is above 0.03, so Differenz is 0.05 and every daylight factor is
                    // lowered by 0.05.
                    double Differenz = Clearnesindex_Tag_neu - p_TaeglichenClearnesIndex;

                    for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
                    {
                        // Night hours keep 0 so the shift cannot give them radiation; factors
                        // pushed below 0 are clipped to 0, which can leave the shifted mean still
                        // off target and force another draw.
                        if (KorrektorFactors[i] != 0)
                        {
                            KorrektorFactors[i] = Math.Max(KorrektorFactors[i] - Differenz, 0);
                        }
                    }

                    Summe_FaktorZeitderExtraterrestrischenStrahlung = 0;

                    for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
                    {
                        Summe_FaktorZeitderExtraterrestrischenStrahlung = Summe_FaktorZeitderExtraterrestrischenStrahlung + KorrektorFactors[i] * Clearnessindex_Stuendlich.ExtraTerrestrischeHorizontalStahlung[i];
                    }

                    Clearnesindex_Tag_neu = Summe_FaktorZeitderExtraterrestrischenStrahlung / ExtraterrestrischeStrahlung_Tag;
                    Abweichung = (Clearnesindex_Tag_neu - p_TaeglichenClearnesIndex) / p_TaeglichenClearnesIndex;
                }
            }
            while (Math.Sqrt(Abweichung * Abweichung) > 0.03);

            for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
            {
                // Clear-sky values are recomputed per hour from the stored sun height, with the
                // extraterrestrial value scaled by 1000 as in the generator.
                Clear_Sky_Stuendlich_Data Hourly_Clear_Sky_Data = Clear_Sky.Clear_Sky_Stuendlich
                                                                (p_Truebungszone, p_TruebungFourier, p_HoeheNN,
                                                                (Clearnessindex_Stuendlich.SonnenStand[i]).Sonnenhoeh, p_Tag,
                                                                Clearnessindex_Stuendlich.ExtraTerrestrischeHorizontalStahlung[i] * 1000);

                // Uses the same clear-sky test as the generator, so these are the hours whose
                // factor was drawn; every other hour gets zeros.
                if (Hourly_Clear_Sky_Data.kh_max_global_Unkorregiert > 0)
                {
                    // Adds the remaining gap between the target and the generated daily index to
                    // the factor and keeps the result within the clear-sky maximum.
                    Clearnessindex_Stuendlich.kh_global[i] = kh_corrected(KorrektorFactors[i], p_TaeglichenClearnesIndex, Clearnesindex_Tag_neu,
                                                                          Hourly_Clear_Sky_Data.kh_max_global_Unkorregiert);
                    Clearnessindex_Stuendlich.G_G_hor_global[i] = Clearnessindex_Stuendlich.kh_global[i] * Clearnessindex_Stuendlich.ExtraTerrestrischeHorizontalStahlung[i];
                    // Ratio of the generated global radiation to the clear-sky global radiation of
                    // the same hour.
                    Clearnessindex_Stuendlich.k_clear_sky_global[i] = Clearnessindex_Stuendlich.G_G_hor_global[i] / Hourly_Clear_Sky_Data.G_G_clear_hor_global;
                    Clearnessindex_Stuendlich.G_G_clear_hor_global[i] = Hourly_Clear_Sky_Data.G_G_clear_hor_global;
                }
                else
                {
                    Clearnessindex_Stuendlich.kh_global[i] = 0;
                    Clearnessindex_Stuendlich.G_G_hor_global[i] = 0;
                    Clearnessindex_Stuendlich.k_clear_sky_global[i] = 0;
                    Clearnessindex_Stuendlich.G_G_clear_hor_global[i] = 0;
                }
            }
            return Clearnessindex_Stuendlich;
        }

        /// <summary>
        /// Example: kh 0.40, kd 0.50 and kd_gen 0.52 give 0.38; if kh_max were 0.35, the result
        /// would be 0.35. A negative sum becomes 0.01, the same lower bound the generator uses for
        /// drawn factors, while a sum of exactly 0 stays 0.
        /// </summary>
        private static double kh_corrected(double kh, double kd, double kd_gen, double kh_max)
        {
            double kh_corr = kh + (kd - kd_gen);

            if (kh_corr > kh_max)
                kh_corr = kh_max;

            if (kh_corr < 0)
                kh_corr = 0.01;

            return kh_corr;
        }

        /// <summary>
        /// Die Clearnessindices werden stündlich mit der Funktion berechnet.
        /// </summary>
        /// <param name="p_TaeglicherClearnessIndex">Clearneindex, welcher in den Tagesdaten vorgegeben ist.</param>
        /// <param name="p_GeoBreite_grad">Geografische Breite in Grad. Norden ist positiv, Süden ist negativ.</param>
        /// <param name="p_GeoLaenge_grad">Geografische Länge in Grad. Osten ist negativ.</param>
        /// <param name="p_Zeitzone">Zeitverschiebung von der Greenwich Mean Time.</param>
        /// <param name="p_Tag">Tag im Jahr.</param>
        /// <param name="p_HoeheNN">Höhe über NN in Metern.</param>
        private static double[] berechneTemporaereStuendlicheClearnessindex(double p_TaeglicherClearnessIndex,
                                                                            double p_GeoBreite_grad,
                                                                            double p_GeoLaenge_grad,
                                                                            double p_Zeitzone,
                                                                            int p_Tag,
                                                                            double p_HoeheNN,
                                                                            object p_Truebungszone,
                                                                            object p_TruebungFourier
                                                                            )
        {
            double Zufallswert = 0;
            // Coefficients of the hourly mean, spread and chaining, each a function of the daily
            // index only; for a daily index of 0.5 they give Lambda ≈ 0.374, Epsilon 0.32, Kappa ≈
            // 0.444, Sigma_A ≈ 0.089, Sigma_B ≈ 0.508 and Phi = 0.525.
            double Lambda = -0.19 + 1.12 * p_TaeglicherClearnessIndex + 0.24 * Math.Exp(-8 * p_TaeglicherClearnessIndex);
            double Epsilon = 0.32 - 1.6 * Math.Pow(p_TaeglicherClearnessIndex - 0.5, 2);
            double Kappa = 0.19 + 2.27 * Math.Pow(p_TaeglicherClearnessIndex, 2) - 2.51 * Math.Pow(p_TaeglicherClearnessIndex, 3);
            double Sigma_A = 0.14 * Math.Exp(-20 * Math.Pow(p_TaeglicherClearnessIndex - 0.35, 2));
            double Sigma_B = 3 * Math.Pow(p_TaeglicherClearnessIndex - 0.45, 2) + 16 * Math.Pow(p_TaeglicherClearnessIndex, 5);
            double Mittelwert = 0;
            double[] KorrektorFactors = new double[Konstanten.AnzahlStundenAmTag];
            // Index of the last hour that received a drawn factor; night hours are skipped, so Y
            // links each daylight hour to the previous daylight hour.
            int VorherigeStunde = 0;
            // Weight of the previous hour's Y; the value passed to Functions.Gleich_in_Normal
            // below is sqrt(1 - Phi²).
            double Phi = -2.12 * Math.Pow(p_TaeglicherClearnessIndex, 2) + 1.71 * p_TaeglicherClearnessIndex + 0.2;
            double[] Y = new double[Konstanten.AnzahlStundenAmTag];

            for (int i = 0; i < Konstanten.AnzahlStundenAmTag; i++)
            {
                // Recomputed here with the same hour numbering i + 1 as in the caller.
                double Sonnenhoehe = SonnenStand.Berechnung(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag, i + 1).Sonnenhoeh;
                // Scaled by 1000 before passing to the clear-sky routine, which works in W/m².
                double Luftweg_extraterrestrische_Strahlung = extraterrestrischen_Horizontalstrahlung.BerechneStundenwert(Sonnenhoehe, p_Tag) * 1000;
                // The two object parameters are cast back to their types, and any other type
                // throws InvalidCastException.
                Clear_Sky_Stuendlich_Data tmpClear_Sky_Stuendlich_Data = Clear_Sky.Clear_Sky_Stuendlich((Truebungszone)p_Truebungszone,
                                                                (FourierKoeffizienten)p_TruebungFourier, p_HoeheNN, Sonnenhoehe, p_Tag, Luftweg_extraterrestrische_Strahlung);

                // Uncorrected hourly clear-sky maximum; it both marks a daylight hour and bounds
                // the drawn factor from above.
                double delta_s = tmpClear_Sky_Stuendlich_Data.kh_max_global_Unkorregiert;

                if (delta_s > 0)
                {
                    // Konstanten.PI_Durch_180 converts degrees to radians; as the sun nears the
                    // horizon the sine nears 0 and the exponential term vanishes.
                    Mittelwert = Lambda + Epsilon * Math.Exp(-Kappa / Math.Sin(Sonnenhoehe * Konstanten.PI_Durch_180));
                    // The spread grows as the sun gets lower, since 1 - sin rises toward 1.
                    // Example at a sun height of 30° with the values above: sin is 0.5, so
                    // Mittelwert ≈ 0.374 + 0.32·e^-0.888 ≈ 0.506 and Sigma ≈ 0.089·e^0.254 ≈
                    // 0.115.
                    double Sigma = Sigma_A * Math.Exp(Sigma_B * (1 - Math.Sin(Sonnenhoehe * Konstanten.PI_Durch_180)));

                    // Repeats until the factor lies between 0.01 and delta_s; each retry also
                    // replaces Y[i], so the chain continues from the accepted value.
                    do
                    {
                        Zufallswert = Functions.Gleich_in_Normal(Math.Sqrt(1 - Math.Pow(Phi, 2)));

                        // If hour 0 had no daylight, VorherigeStunde is still 0 and Y[0] is 0, so
                        // the first daylight hour starts from the drawn value alone.
                        if (i != 0)
                            Y[i] = Phi * Y[VorherigeStunde] + Zufallswert;
                        else
                            Y[i] = Zufallswert;

                        KorrektorFactors[i] = Mittelwert + Sigma * Y[i];
                    }
                    while (KorrektorFactors[i] < 0.01 | KorrektorFactors[i] > delta_s);

                    VorherigeStunde = i;
                }
                else
                {
                    // Zero marks a night hour, and the caller's shift leaves it unchanged.
                    KorrektorFactors[i] = 0;
                }
            }

            return KorrektorFactors;
        }
    }
}
