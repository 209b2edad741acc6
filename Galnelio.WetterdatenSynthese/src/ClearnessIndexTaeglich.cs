/*
 * Generates a synthetic month of daily clearness indices and daily global horizontal irradiation
 * from a monthly mean clearness index. BerechneMonatweise_ClearnessIndex_Taeglich drives the whole
 * process. It builds a second-order autoregressive series from random numbers, turns each value
 * into a probability, and inverts a bounded distribution by Newton's method to get each day's
 * ratio to the monthly index. Whole months are redrawn until their mean and spread fit, days above
 * the clear-sky limit are capped and their excess moved to another day, and the results are stored
 * per day. The private helpers supply the target variance, the noise size, the Newton starting
 * value, the function and derivative for Newton, and the day of year of each month's first day.
 */
namespace Galnelio.WetterdatenSynthese
{
    using Galnelio.WetterdatenSynthese.Data;
    using System;
    using System.Runtime.CompilerServices;

    internal static class ClearnessIndexTaeglich
    {
        /// <summary>
        /// Gives the target variance of the daily ratio as a piecewise linear function of the
        /// monthly index. It is 0.1926 up to 0.2, then 0.269 − 0.382·k, and it is held at 0.01 from
        /// the point where that line reaches 0.01 (0.259 / 0.382). For example, k = 0.5 gives
        /// 0.078, so clearer months vary less.
        /// </summary>
        private static double BerechnungVarianz(double p_MonatlicherClearnessIndex)
        {
            if (p_MonatlicherClearnessIndex <= 0.2)
            {
                return 0.1926;
            }
            if (p_MonatlicherClearnessIndex > 0.6780104712041884)
            {
                return 0.01;
            }
            return ((0.269 - (0.382 * p_MonatlicherClearnessIndex)) * 1.0);
        }

        /// <summary>
        /// Maps a series value z to a probability in [0, 1] that is symmetric about 0.5. Positive z
        /// adds the root term to 0.5 and zero or negative z subtracts it, so z = 0 yields 0.5 and
        /// large |z| approaches 1 or 0. The result is a cumulative-distribution target, not a sign.
        /// </summary>
        private static double berechneVorzeichenDerTagesreihe(double p_WertDerTagesZeitReihe)
        {
            double wahrscheinlichkeit;
            if (p_WertDerTagesZeitReihe > 0.0)
            {
                wahrscheinlichkeit = 0.5 * (1.0 + Math.Sqrt(1.0 - Math.Exp((-2.0 * Math.Pow(p_WertDerTagesZeitReihe, 2.0)) / Konstanten.PI)));
                return wahrscheinlichkeit;
            }
            wahrscheinlichkeit = 0.5 * (1.0 - Math.Sqrt(1.0 - Math.Exp((-2.0 * Math.Pow(p_WertDerTagesZeitReihe, 2.0)) / Konstanten.PI)));
            return wahrscheinlichkeit;
        }

        /// <summary>
        /// Returns one month of daily values. p_Monat selects the day count and the first day of
        /// year, and the clear-sky and extraterrestrial helpers are called per day with
        /// tagMonatsAnfang + index. Results depend on the random draws in Functions, so repeated
        /// calls give different months.
        /// </summary>
        public static ClearnessIndex_Taeglich_Data BerechneMonatweise_ClearnessIndex_Taeglich(int p_Monat, double p_MonatlichenClearnesIndex, double p_Regressionskoeffizient_1_Ordung, double p_Regressionskoeffizient_2_Ordnung, Truebungszone p_Truebungszone, FourierKoeffizienten p_TruebungFourier, double p_HoeheNN, double p_GeoBreite_grad, double p_GeoLaenge_grad, double p_Zeitzone)
        {
            int tageImMonat = Functions.GetTageImMonat(p_Monat);
            int tagMonatsAnfang = Tag_Monats_Anfang(p_Monat);
            ClearnessIndex_Taeglich_Data data = new ClearnessIndex_Taeglich_Data();
            data.MonatIndex = p_Monat;
            data.E_G_hor_day_global_ImMonat = new double[tageImMonat];
            data.kd_global_Taeglich_Im_Monat = new double[tageImMonat];
            data.E_G_clear_hor_day_global = new double[tageImMonat];
            double[] zeitreihe = new double[tageImMonat];
            double varianz = BerechnungVarianz(p_MonatlichenClearnesIndex);
            double standardabweichungderZufallszahl = BerechneStandardabweichungderZufallszahl(p_Regressionskoeffizient_1_Ordung, p_Regressionskoeffizient_2_Ordnung);
            // The exponent n solves 2 / ((n + 1)(n + 4)) = varianz, which is the variance of the
            // density a·x^n·(1 − x/xmax) on [0, xmax]. For example, varianz 0.01 gives n ≈ 11.7
            // and varianz 0.1926 gives n ≈ 1.06.
            double exponent = -2.5 + (0.5 * Math.Sqrt(9.0 + (8.0 / varianz)));
            // This upper bound makes the distribution's mean, (n + 1)·xmax/(n + 3), exactly 1, so
            // sampled ratios average to the monthly index. For n ≈ 11.7, xmax ≈ 1.16.
            double xmax = (exponent + 3.0) / (exponent + 1.0);
            // Normalising constant that makes the cumulative distribution reach exactly 1 at x =
            // xmax.
            double faktor = ((exponent + 1.0) * (exponent + 2.0)) / Math.Pow(xmax, exponent + 1.0);
            double[] kdTaeglich = new double[tageImMonat];
            double[] verhaeltnis = new double[tageImMonat];
            double startwert = BerechneStartwertIteration(p_MonatlichenClearnesIndex);
            double mittelwert;
            double varianzDerReihe;

            // A whole month is redrawn until its spread reaches the target variance and the mean
            // ratio is within 0.01 of 1; the loop has no cap, but stops after one pass when the
            // 0.05 floor alone keeps every ratio above 1.01.
            do
            {
                double summe = 0.0;
                double quadratsumme = 0.0;
                double[] zufallszaheln = BerechneZufallszaheln(tageImMonat, standardabweichungderZufallszahl);
                for (int index = 0; index < tageImMonat; index++)
                {
                    // The first two days lack earlier values, so day 0 is noise alone and day 1
                    // uses only the first-order term.
                    if (index == 0)
                    {
                        zeitreihe[index] = zufallszaheln[index];
                    }
                    else if (index == 1)
                    {
                        zeitreihe[index] = (p_Regressionskoeffizient_1_Ordung * zeitreihe[index - 1]) + zufallszaheln[index];
                    }
                    else
                    {
                        zeitreihe[index] = ((p_Regressionskoeffizient_1_Ordung * zeitreihe[index - 1]) + (p_Regressionskoeffizient_2_Ordnung * zeitreihe[index - 2])) + zufallszaheln[index];
                    }
                    double vorzeichen = berechneVorzeichenDerTagesreihe(zeitreihe[index]);
                    // Newton's method solves F(x) = vorzeichen using Iterationswert and its exact
                    // derivative Ableitung. It has no iteration cap and runs until the residual is
                    // below 0.001.
                    double x = startwert;
                    double wert = Iterationswert(x, exponent, faktor, xmax, vorzeichen);
                    do
                    {
                        x -= wert / Ableitung(x, exponent, faktor, xmax, vorzeichen);
                        wert = Iterationswert(x, exponent, faktor, xmax, vorzeichen);
                    }
                    while (Math.Abs(wert) >= 0.001);
                    // x is the day's ratio to the monthly index, so scaling it by the index gives
                    // the daily clearness index.
                    kdTaeglich[index] = x * p_MonatlichenClearnesIndex;
                    // Days below 0.05 are raised to 0.05, and x is recomputed so that the mean and
                    // variance checks see the floored value. A zero monthly index sets x to 0
                    // instead of dividing by zero.
                    if (kdTaeglich[index] < 0.05)
                    {
                        kdTaeglich[index] = 0.05;
                        if (p_MonatlichenClearnesIndex == 0.0)
                        {
                            x = 0.0;
                        }
                        else
                        {
                            x = kdTaeglich[index] / p_MonatlichenClearnesIndex;
                        }
                    }
                    Clear_Sky_Taeglich_Data clearSky = Clear_Sky.Clear_Sky_Taeglich(p_Truebungszone, p_TruebungFourier, p_HoeheNN, p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, tagMonatsAnfang + index);
                    double extraterrestrisch = extraterrestrischen_Horizontalstrahlung.BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, tagMonatsAnfang + index);
                    // Ratio of the day's global irradiation to its clear-sky value, used later to
                    // pick a day that receives the excess from a capped day.
                    verhaeltnis[index] = (kdTaeglich[index] * extraterrestrisch) / clearSky.E_G_clear_hor_day_global;
                    summe += x;
                    // Skipped for a zero monthly index; the variance then stays 0, and the outer
                    // loop ends only through the floor condition, because varianz is never below 0.01.
                    if (p_MonatlichenClearnesIndex != 0.0)
                    {
                        quadratsumme += Math.Pow((kdTaeglich[index] / p_MonatlichenClearnesIndex) - 1.0, 2.0);
                    }
                }
                // Both statistics are taken about 1, the expected ratio, over all days of the
                // month.
                mittelwert = summe / tageImMonat;
                varianzDerReihe = quadratsumme / tageImMonat;
            }
            while (((varianzDerReihe < varianz) || (Math.Abs(1.0 - mittelwert) > 0.01)) && (p_MonatlichenClearnesIndex * 1.01 >= 0.05));

            for (int index = 0; index < tageImMonat; index++)
            {
                Clear_Sky_Taeglich_Data clearSky = Clear_Sky.Clear_Sky_Taeglich(p_Truebungszone, p_TruebungFourier, p_HoeheNN, p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, tagMonatsAnfang + index);
                double extraterrestrisch = extraterrestrischen_Horizontalstrahlung.BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, tagMonatsAnfang + index);
                data.E_G_clear_hor_day_global[index] = clearSky.E_G_clear_hor_day_global;
                // A day above the clear-sky maximum is reset to the clear-sky ratio scaled by 1
                // plus Functions.Gleich_in_Normal(0.025), and the removed amount differenz is
                // added to one other day.
                if (kdTaeglich[index] > clearSky.kd_max_global)
                {
                    double alterWert = kdTaeglich[index];
                    kdTaeglich[index] = ((1.0 + Functions.Gleich_in_Normal(0.025)) * clearSky.E_G_clear_hor_day_global) / extraterrestrisch;
                    double differenz = alterWert - kdTaeglich[index];
                    double versuche = 0.0;
                    bool differenzVerteilt = false;
                    do
                    {
                        // Each pass draws a random level in [0.70, 0.90) and looks for a day whose
                        // ratio lies within ±2.5 % of it. After 101 failed passes the loop ends
                        // and differenz goes to no day.
                        double grenze = ((20.0 * Functions.Rnd.NextDouble()) + 70.0) / 100.0;
                        for (int tag = 0; tag < tageImMonat; tag++)
                        {
                            // differenzVerteilt limits the transfer to the first matching day in this pass.
                            if (!differenzVerteilt && ((verhaeltnis[tag] > (0.975 * grenze)) && (verhaeltnis[tag] < (1.025 * grenze))))
                            {
                                kdTaeglich[tag] += differenz;
                                verhaeltnis[tag] = (kdTaeglich[tag] * extraterrestrisch) / clearSky.E_G_clear_hor_day_global;
                                differenzVerteilt = true;
                            }
                        }
                        if (!differenzVerteilt)
                        {
                            versuche += 1.0;
                        }
                    }
                    while (!(differenzVerteilt || (versuche > 100.0)));
                }
            }

            // Stores each daily index and converts it to daily global irradiation by multiplying
            // it by that day's extraterrestrial value.
            for (int index = 0; index < tageImMonat; index++)
            {
                double extraterrestrisch = extraterrestrischen_Horizontalstrahlung.BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, tagMonatsAnfang + index);
                data.kd_global_Taeglich_Im_Monat[index] = kdTaeglich[index];
                data.E_G_hor_day_global_ImMonat[index] = kdTaeglich[index] * extraterrestrisch;
            }
            return data;
        }

        /// <summary>
        /// Mean irradiation divided by extraterrestrial irradiation. With double arithmetic, a zero
        /// denominator yields infinity or NaN rather than an exception.
        /// </summary>
        public static double BerechneMonatlichenClearnesIndex(double p_MittlereEinstrahlungImMonat, double p_ExtraterestischeEinstrahlungImMonat)
        {
            return (p_MittlereEinstrahlungImMonat / p_ExtraterestischeEinstrahlungImMonat);
        }

        /// <summary>
        /// Noise size for the autoregressive series. With the second coefficient at 0 it reduces to
        /// sqrt(1 − φ1²), e.g. 0.866 for φ1 = 0.5, which gives an AR(1) series unit variance.
        /// </summary>
        private static double BerechneStandardabweichungderZufallszahl(double p_Regressionskoeffizient_1_Ordung, double p_Regressionskoeffizient_2_Ordnung)
        {
            return Math.Sqrt(1.0 - Math.Pow(p_Regressionskoeffizient_1_Ordung, 2.0) - Math.Pow(p_Regressionskoeffizient_2_Ordnung, 2.0) - ((2.0 * Math.Pow(p_Regressionskoeffizient_1_Ordung, 2.0)) * Math.Pow(p_Regressionskoeffizient_2_Ordnung, 2.0)) / (1.0 - Math.Pow(p_Regressionskoeffizient_2_Ordnung, 2.0)));
        }

        /// <summary>
        /// Draws one value per day with Functions.Gleich_in_Normal. A new array is made on every
        /// outer pass, so each retry is a new month.
        /// </summary>
        private static double[] BerechneZufallszaheln(int p_LaengeDesArrays, double p_StandardabweichungderZufallszahl)
        {
            double[] zufallszahlen = new double[p_LaengeDesArrays];
            for (int i = 0; i < p_LaengeDesArrays; i++)
            {
                zufallszahlen[i] = Functions.Gleich_in_Normal(p_StandardabweichungderZufallszahl);
            }
            return zufallszahlen;
        }

        /// <summary>
        /// Newton starting points rise as the monthly index falls, in line with the larger xmax for
        /// low indices (about 1.97 at varianz 0.1926). The final 0.0 is reached only for NaN,
        /// because the three tests cover every other value.
        /// </summary>
        private static double BerechneStartwertIteration(double km)
        {
            if ((km > 0.4) & (km <= 0.6))
            {
                return 1.2;
            }
            if (km <= 0.4)
            {
                return 1.4;
            }
            if (km > 0.6)
            {
                return 1.15;
            }
            return 0.0;
        }

        /// <summary>
        /// Residual that is zero exactly where the cumulative distribution a·x^(n+1)·(1/(n+1) −
        /// x/((n+2)·xmax)) equals F_Zj. The equation is divided through by the bracket term for
        /// Newton's method.
        /// </summary>
        private static double Iterationswert(double Xj, double n, double a, double Xmax, double F_Zj)
        {
            return ((a * Math.Pow(Xj, n + 1.0)) - (F_Zj / ((1.0 / (n + 1.0)) - ((1.0 / (n + 2.0)) * (Xj / Xmax)))));
        }

        /// <summary>
        /// Exact derivative of Iterationswert with respect to Xj: a·(n+1)·x^n minus F_Zj over
        /// (n+2)·Xmax times the squared bracket term.
        /// </summary>
        private static double Ableitung(double Xj, double n, double a, double Xmax, double F_Zj)
        {
            return ((a * (n + 1.0)) * Math.Pow(Xj, n) - (F_Zj / (((n + 2.0) * Xmax) * Math.Pow((1.0 / (n + 1.0)) - ((1.0 / (n + 2.0)) * (Xj / Xmax)), 2.0))));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int Tag_Monats_Anfang(int p_Monat)
        {
            if (p_Monat == 1)
            {
                return 1;
            }
            if (p_Monat == 2)
            {
                return 32;
            }
            if (p_Monat == 3)
            {
                return 60;
            }
            if (p_Monat == 4)
            {
                return 91;
            }
            if (p_Monat == 5)
            {
                return 121;
            }
            if (p_Monat == 6)
            {
                return 152;
            }
            if (p_Monat == 7)
            {
                return 182;
            }
            if (p_Monat == 8)
            {
                return 213;
            }
            if (p_Monat == 9)
            {
                return 244;
            }
            if (p_Monat == 10)
            {
                return 274;
            }
            if (p_Monat == 11)
            {
                return 305;
            }
            if (p_Monat == 12)
            {
                return 335;
            }
            if (p_Monat == 13)
            {
                return 366;
            }
            return 0;
        }
    }
}
