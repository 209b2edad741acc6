/*
 * Splits a series of hourly horizontal global irradiance records into per-minute clearness
 * sequences drawn at random, and hands each hour's sequence to
 * StuendlicheMinuten.getStuendlicheMinuten to build that hour's minute record. The public
 * overloads take latitude, longitude, time zone, altitude and turbidity settings from a transfer
 * object, and all of them end in one private loop. For each sunlit hour the loop forms the
 * clearness ratios of the previous, current and next hour, and estimate_sigmas turns them into a
 * random spread. estimate_intterm then draws beta-distributed minute values inside bounds set by
 * that spread, and orders them along an autocorrelated random series. The last minute value of
 * each hour steers the ordering of the next one, so hours must be processed in sequence, and
 * output varies between calls because Functions.Rnd and Functions.gasdev are random.
 */
using System;
using System.Collections.Generic;
using Galnelio.WetterdatenSynthese.Minuten_Strahlungssynthese;
using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;

namespace Galnelio.WetterdatenSynthese {
    /// <summary>
    /// The class declares no fields; the only value carried from hour to hour is the local xx2
    /// inside the main loop.
    /// </summary>
    public static class MinutenWerte {

        /// <summary>
        /// Bei dieser Methode werden die gegebenen Stuendlichen Daten auf Minuten basis aufgesplittet.
        /// </summary>
        /// <param name="p_ZeitschrittenUebergabe"></param>
        /// <param name="p_Diffus_Fraction"></param>
        /// <returns>
        /// Gibt die StuendlicheMinuten_Data Liste wieder.
        /// </returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static List<StuendlicheMinuten_Data> getMinutenWerteEinstahlungHorizontal(IZeitschritteUebergabe p_ZeitschrittenUebergabe,
                                List<Diffus_Fraction_Data> p_Diffus_Fraction) {

            // Reads the site coordinates from Rohdaten and the time zone, altitude and turbidity
            // settings from ZeitschritteParameter; the turbidity values travel as object and are
            // cast only when a sunlit hour is processed.
            return getMinutenWerteEinstahlungHorizontal(p_ZeitschrittenUebergabe.Rohdaten.Breitengrad,
                p_ZeitschrittenUebergabe.Rohdaten.Laengengrad,
                p_ZeitschrittenUebergabe.ZeitschritteParameter.Zeitzone,
                p_ZeitschrittenUebergabe.ZeitschritteParameter.HoeheUeberNormalNull,
                p_ZeitschrittenUebergabe.ZeitschritteParameter.Truebungszone,
                p_ZeitschrittenUebergabe.ZeitschritteParameter.TruebungFourier,
                p_Diffus_Fraction);
        }

        /// <summary>
        /// Bei dieser Methode werden die gegebenen Stuendlichen Daten auf Minuten basis aufgesplittet.
        /// </summary>
        /// <param name="p_HaeufigkeitenUebergabe"></param>
        /// <returns>
        /// Gibt die StuendlicheMinuten_Data Liste wieder.
        /// </returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static List<StuendlicheMinuten_Data> getMinutenWerteEinstahlungHorizontal(IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe) {

            // Computes the hourly values first with Stundenwerte, then forwards them to the
            // overload that takes precomputed hours, so both entry points end in the same loop.
            List<Diffus_Fraction_Data> p_Diffus_Fraction = Stundenwerte.getStundenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe).StundenWerte;
            return getMinutenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe, p_Diffus_Fraction);
        }

        /// <summary>
        /// Bei dieser Methode werden die gegebenen Stuendlichen Daten auf Minuten basis aufgesplittet.
        /// </summary>
        /// <param name="p_HaeufigkeitenUebergabe"></param>
        /// <param name="p_Diffus_Fraction"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static List<StuendlicheMinuten_Data> getMinutenWerteEinstahlungHorizontal(IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe,
                                                List<Diffus_Fraction_Data> p_Diffus_Fraction) {

            // Same forwarding as the Zeitschritte overload, but the settings come from
            // HaeufigkeitenParameter.
            return getMinutenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe.Rohdaten.Breitengrad,
    p_HaeufigkeitenUebergabe.Rohdaten.Laengengrad,
    p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Zeitzone,
    p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull,
    p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Truebungszone,
    p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.TruebungFourier,
    p_Diffus_Fraction);
        }

        #region Interne Methoden

        /// <summary>
        /// Bei dieser Methode werden die gegebenen Stuendlichen Daten auf Minuten basis aufgesplittet.
        /// </summary>
        /// <param name="p_Breitengrad"></param>
        /// <param name="p_Laengengrad"></param>
        /// <param name="p_Zeitzone"></param>
        /// <param name="p_HoeheUeberNormalNull"></param>
        /// <param name="p_Truebungszone"></param>
        /// <param name="p_TruebungFourier"></param>
        /// <param name="p_Diffus_Fraction"></param>
        /// <returns>
        /// Gibt die StuendlicheMinuten_Data Liste wieder.
        /// </returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static List<StuendlicheMinuten_Data> getMinutenWerteEinstahlungHorizontal(double p_Breitengrad, double p_Laengengrad, double p_Zeitzone,
            double p_HoeheUeberNormalNull, Object p_Truebungszone, Object p_TruebungFourier, List<Diffus_Fraction_Data> p_Diffus_Fraction) {
            // Ergebnis-Variable

            List<StuendlicheMinuten_Data> Result = new List<StuendlicheMinuten_Data>();

            // rtm, rt and p hold the clearness ratio (global divided by clear-sky global) of the
            // previous, current and next hour; every sunlit branch assigns all three, so no ratio
            // from an earlier hour leaks into the next one.
            double rtm = 0;
            double rt = 0;
            double p = 0;
            // xx2 carries the last minute value of the previous sunlit hour into estimate_intterm;
            // it starts at 0 and dark hours leave it unchanged, so after a night it still holds
            // the value from the evening before.
            double xx2 = 0;

            // Covers every hour except the last, because each case reads entry i+1; a list with a
            // single entry skips the loop and yields one bare record.
            for (int i = 0; i < (p_Diffus_Fraction.Count - 1); i++) {

                // Sunrise case: dark now, sunlit next hour with a positive clear-sky value. All
                // three ratios come from the next hour. Example: next hour with global 120 and
                // clear-sky 200 gives rtm = p = 0.6 and rt = 1/200 = 0.005.
                if (p_Diffus_Fraction[i].Sonnenstand.Sonnenhoeh == 0 & p_Diffus_Fraction[i + 1].Sonnenstand.Sonnenhoeh > 0 &
                        p_Diffus_Fraction[i + 1].G_G_clear_hor_global > 0) {
                    
                    //Dieser Bereich bezieht sich auf den Sonnenaufgang vom letzten auf den aktuellen tag. 
                    //Also wenn die Sonne nicht scheint und am nächsten Tag scheint.

                    rtm = p_Diffus_Fraction[i + 1].G_G_hor_global / p_Diffus_Fraction[i + 1].G_G_clear_hor_global;
                    rt = 1 / p_Diffus_Fraction[i + 1].G_G_clear_hor_global;
                    p = p_Diffus_Fraction[i + 1].G_G_hor_global / p_Diffus_Fraction[i + 1].G_G_clear_hor_global;

                    // With no global value in the next hour both ratios would be 0, so p and rtm
                    // take rt instead.
                    if (p_Diffus_Fraction[i + 1].G_G_hor_global == 0) {
                        p = rt;
                        rtm = rt;
                    }

                    // Each ratio is capped at 1.5 before it enters the spread estimate; each
                    // sunlit branch repeats these caps.
                    if (rtm > 1.5) {
                        rtm = 1.5;
                    }
                    if (rt > 1.5) {
                        rt = 1.5;
                    }
                    if (p > 1.5) {
                        p = 1.5;

                    }

                    // The spread depends on how far the current ratio lies from its neighbours;
                    // estimate_intterm then draws one ratio per minute around rt.
                    double a_sigma_glob = estimate_sigmas(rtm, rt, p);
                    double[] intterm = estimate_intterm(rt, xx2, a_sigma_glob);
                    // Element 59 is the last minute of this hour and becomes the reference value
                    // that getIndexARR uses when ordering the next hour's minutes.
                    xx2 = intterm[59];

                    // gg is the hourly global amount handed on with the minute ratios. At sunrise
                    // the current hour is often 0, so it falls back to the next hour's global
                    // value and, if that is 0 too, to the extraterrestrial horizontal value for
                    // the next hour's sun height on the current day.
                    double gg = p_Diffus_Fraction[i].G_G_hor_global;
                    
                    if (gg == 0) {
                        if (p_Diffus_Fraction[i + 1].G_G_hor_global > 0) {
                            gg = p_Diffus_Fraction[i + 1].G_G_hor_global;
                        } else {
                            

                            gg = extraterrestrischen_Horizontalstrahlung.BerechneStundenwert(p_Diffus_Fraction[i + 1].Sonnenstand.Sonnenhoeh,
                                p_Diffus_Fraction[i].Tag);
                        }
                    }

                    // The turbidity arguments are cast here; an object of another type throws
                    // InvalidCastException, but only once a sunlit hour is reached.
                    StuendlicheMinuten_Data Stundenwerte = StuendlicheMinuten.getStuendlicheMinuten(intterm, gg, p_Breitengrad,
                        p_Laengengrad, p_Zeitzone, p_HoeheUeberNormalNull, (Truebungszone)p_Truebungszone, (Data.FourierKoeffizienten)p_TruebungFourier,
                        p_Diffus_Fraction[i].Tag, p_Diffus_Fraction[i].Stunde);

                    // The month is set after the call, because the call itself receives only day
                    // and hour.
                    Stundenwerte.Monat = p_Diffus_Fraction[i].Monat;

                    Result.Add(Stundenwerte);
                } else if (p_Diffus_Fraction[i].Sonnenstand.Sonnenhoeh > 0 &
                            p_Diffus_Fraction[i + 1].Sonnenstand.Sonnenhoeh > 0 & i > 0) {

                    //Dieser Bereich bezieht sich auf die Differenz zwischen dem jetztigem und dem nachfolgendem Tag. 
                    //Also es scheint in bei beiden die Sonne.

                    rtm = p_Diffus_Fraction[i + 1].G_G_hor_global / p_Diffus_Fraction[i + 1].G_G_clear_hor_global;

                    // Daytime case, reached only for i > 0 because the previous hour is read. rtm
                    // starts as the next hour's ratio and is replaced by the previous hour's ratio
                    // when that hour was sunlit with a positive global value.
                    if (p_Diffus_Fraction[i - 1].Sonnenstand.Sonnenhoeh > 0 & p_Diffus_Fraction[i - 1].G_G_hor_global > 0) {
                        rtm = p_Diffus_Fraction[i - 1].G_G_hor_global / p_Diffus_Fraction[i - 1].G_G_clear_hor_global;
                    }

                    // A ratio is formed only when the clear-sky value is positive; otherwise rt,
                    // and below p, repeat rtm. Example: previous 0.5, current 0.6, next 0.7 gives
                    // rtm 0.5, rt 0.6, p 0.7.
                    if (p_Diffus_Fraction[i].G_G_clear_hor_global > 0) {
                        rt = p_Diffus_Fraction[i].G_G_hor_global / p_Diffus_Fraction[i].G_G_clear_hor_global;
                    } else {
                        rt = rtm;
                    }

                    if (p_Diffus_Fraction[i + 1].G_G_clear_hor_global > 0) {
                        p = p_Diffus_Fraction[i + 1].G_G_hor_global / p_Diffus_Fraction[i + 1].G_G_clear_hor_global;
                    } else {
                        p = rtm;
                    }

                    if (rtm > 1.5) {
                        rtm = 1.5;
                    }
                    if (rt > 1.5) {
                        rt = 1.5;
                    }
                    if (p > 1.5) {
                        p = 1.5;
                    }

                    double a_sigma_glob = estimate_sigmas(rtm, rt, p);
                    double[] intterm = estimate_intterm(rt, xx2, a_sigma_glob);
                    xx2 = intterm[59];

                    // Here gg is the current hour's global value with no fallback.
                    double gg = p_Diffus_Fraction[i].G_G_hor_global;

                    StuendlicheMinuten_Data Stundenwerte = StuendlicheMinuten.getStuendlicheMinuten(intterm,
                gg, p_Breitengrad,
                p_Laengengrad, p_Zeitzone, p_HoeheUeberNormalNull, (Truebungszone)p_Truebungszone, (Data.FourierKoeffizienten)p_TruebungFourier,
                p_Diffus_Fraction[i].Tag, p_Diffus_Fraction[i].Stunde);

                    Stundenwerte.Monat = p_Diffus_Fraction[i].Monat;

                    Result.Add(Stundenwerte);

                } else if (p_Diffus_Fraction[i].Sonnenstand.Sonnenhoeh > 0 &
                            p_Diffus_Fraction[i + 1].Sonnenstand.Sonnenhoeh == 0 & i > 0) {

                    // Sunset case: sunlit now, dark next, i > 0. rtm comes from the previous hour
                    // if its clear-sky value is positive, else from the current hour, and
                    // otherwise stays 0.
                    rtm = 0;
                    if (p_Diffus_Fraction[i - 1].G_G_clear_hor_global > 0) {
                        rtm = p_Diffus_Fraction[i - 1].G_G_hor_global / p_Diffus_Fraction[i - 1].G_G_clear_hor_global;
                    } else if (p_Diffus_Fraction[i].G_G_clear_hor_global > 0) {
                        rtm = p_Diffus_Fraction[i].G_G_hor_global / p_Diffus_Fraction[i].G_G_clear_hor_global;
                    }

                    // rt takes the current ratio only when the current global value is positive;
                    // otherwise it repeats rtm. This test checks the global value, while the other
                    // branches check the clear-sky value.
                    if (p_Diffus_Fraction[i].G_G_hor_global > 0) {
                        rt = p_Diffus_Fraction[i].G_G_hor_global / p_Diffus_Fraction[i].G_G_clear_hor_global;
                    } else {
                        rt = rtm;
                    }

                    // The next hour is dark, so p repeats rtm; both differences in estimate_sigmas
                    // are then equal and its deviation reduces to the absolute step from rtm to
                    // rt.
                    p = rtm;

                    if (rtm > 1.5) {
                        rtm = 1.5;
                    }
                    if (rt > 1.5) {
                        rt = 1.5;
                    }
                    if (p > 1.5) {
                        p = 1.5;
                    }

                    double a_sigma_glob = estimate_sigmas(rtm, rt, p);
                    double[] intterm = estimate_intterm(rt, xx2, a_sigma_glob);
                    xx2 = intterm[59];

                    double gg = p_Diffus_Fraction[i].G_G_hor_global;

                    StuendlicheMinuten_Data Stundenwerte = StuendlicheMinuten.getStuendlicheMinuten(intterm,
                gg, p_Breitengrad,
                p_Laengengrad, p_Zeitzone, p_HoeheUeberNormalNull, (Truebungszone)p_Truebungszone, (Data.FourierKoeffizienten)p_TruebungFourier,
                p_Diffus_Fraction[i].Tag, p_Diffus_Fraction[i].Stunde);

                    Stundenwerte.Monat = p_Diffus_Fraction[i].Monat;

                    Result.Add(Stundenwerte);

                } else {
                    // Every other hour, including dark hours and a sunlit hour at index 0, gets a
                    // record with only hour, day and month set and all other fields as the
                    // constructor leaves them.
                    StuendlicheMinuten_Data Stundenwerte = new StuendlicheMinuten_Data();
                    Stundenwerte.Stunde = p_Diffus_Fraction[i].Stunde;
                    Stundenwerte.Tag = p_Diffus_Fraction[i].Tag;
                    Stundenwerte.Monat = p_Diffus_Fraction[i].Monat;

                    Result.Add(Stundenwerte);
                }

            }

            //letzten Eintrag separat betrachten, da kein nachfolgender Wert existiert.
            int q = p_Diffus_Fraction.Count - 1;

            // With this record the result holds exactly one entry per input entry, in input order.
            // An empty input list makes q equal -1, and the index access throws
            // ArgumentOutOfRangeException.
            StuendlicheMinuten_Data StundenwerteLetzter = new StuendlicheMinuten_Data();
            StundenwerteLetzter.Stunde = p_Diffus_Fraction[q].Stunde;
            StundenwerteLetzter.Tag = p_Diffus_Fraction[q].Tag;
            StundenwerteLetzter.Monat = p_Diffus_Fraction[q].Monat;

            Result.Add(StundenwerteLetzter);


            return Result;
        }

        /// <summary>
        /// Estimte den Intterm wert.
        /// </summary>
        /// <param name="p_k_glob"></param>
        /// <param name="p_previous_ligoh"></param>
        /// <param name="p_sigma_glob"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double[] estimate_intterm(double p_k_glob, double p_previous_ligoh, double p_sigma_glob) {

            double a = 0;

            double b = 0;
            int[] indexarr;
            // Each array holds one value per minute; callers read element 59 as the last minute.
            double[] ligoharr = new double[Konstanten.MinutenProStunde];
            double[] t_ligoh = new double[Konstanten.MinutenProStunde];
            double[] sortiert = new double[Konstanten.MinutenProStunde];
            double[] key;
            double[] aundb;

            // The attenuation pair depends only on which band the ratio falls in.
            key = (double[])holeAttenuation(p_k_glob);

            // b and a become the lower and upper bounds for the minute ratios. With a spread of 0
            // they sit close around k: b = k - 0.12 and a = k + 0.005. As the spread grows, b
            // tends to -0.09 (then raised to 0) and a to 1.505, so the range widens; key sets how
            // fast each bound moves.
            b = (p_k_glob - 0.03d) * exponential(-11 * key[0] * potenz(p_sigma_glob, 1.4d)) - 0.09d;

            a = (p_k_glob - 1.5d) * exponential(-9 * key[1] * potenz(p_sigma_glob, 1.3d)) + 1.505d;

            if (b < 0) {
                b = 0;
            }

            // The bounds are passed as rgmin and rgmax, so getAunbB measures k and the spread
            // relative to the range b..a.
            aundb = (double[])holeAundB(b, a, p_k_glob, p_sigma_glob);
            // holeStArr draws one value in 0..1 per minute from the beta parameters in aundb.
            ligoharr = (double[])holeStArr(aundb);

            for (int i = 0; i < Konstanten.MinutenProStunde; i++) {

                // Linear mapping onto b..a, capped at 0.99. Example: b = 0.4, a = 0.7 and a draw
                // of 0.5 give 0.55.
                t_ligoh[i] = b + (a - b) * ligoharr[i];

                if (t_ligoh[i] > 0.99d) {
                    t_ligoh[i] = 0.99d;
                }
            }

            // The drawn values come in draw order; holeIndexArr returns an index order built from
            // an autocorrelated random series anchored at the previous hour's last value, and the
            // loop below rearranges the values along it.
            indexarr = (int[])holeIndexArr(t_ligoh, p_previous_ligoh);

            for (int i = 0; i < Konstanten.MinutenProStunde; i++) {
                sortiert[i] = t_ligoh[indexarr[i]];
            }

            return sortiert;
        }

        /// <summary>
        /// schätzt die Sigma-Wert.
        /// </summary>
        /// <param name="p_k_glob0"></param>
        /// <param name="p_k_glob1"></param>
        /// <param name="p_k_glob2"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double estimate_sigmas(double p_k_glob0, double p_k_glob1, double p_k_glob2) {
            // Takes the previous, current and next ratio and returns a random spread for the
            // current hour; the current ratio selects the band factors, and its distance to both
            // neighbours scales the result.
            double abweichung = 0;
            double skala = 0;
            double sigma = 0;
            double sigmaDiffus = 0;
            double korrekturGlob = 0;
            double korrekturDiffus = 0;
            double differenz = 0;
            double obergrenze = 0;
            double faktor = 0;
            double form = 0;
            double zufall = 0;
            double weibull = 0;
            int stufe = 0;
            double gammaWert = 0;
            double sigmaDiffusKorr = 0;
            double sigmaGlob = 0;
            double mitte = 0;

            // abweichung is the root mean square of the two steps to the neighbours. Example: 0.5,
            // 0.6, 0.7 gives sqrt(0.5 × (0.01 + 0.01)) = 0.1.
            abweichung = wurzel(0.5d * (potenz(p_k_glob1 - p_k_glob0, 2) + potenz(p_k_glob1 - p_k_glob2, 2)));

            // The bands do not overlap, so exactly one factor applies to any ratio that is not
            // NaN. For 0.6 it is 1.6, because the second band includes its upper edge.
            if (p_k_glob1 <= 0.3) {
                faktor = 1.3d;
            }
            if (p_k_glob1 > 0.3 & p_k_glob1 <= 0.6) {
                faktor = 1.6d;
            }
            if (p_k_glob1 > 0.6 & p_k_glob1 <= 0.9) {
                faktor = 2;
            }
            if (p_k_glob1 > 0.9) {
                faktor = 0.5d;
            }

            // Example continued: (0.87 × 0.36 × 0.4 + 0.39 × 0.775 × 0.1) × 1.6 ≈ 0.249. The first
            // term turns negative for ratios above 1, and a negative total is raised to 0.
            skala = (0.87d * potenz(p_k_glob1, 2) * (1 - p_k_glob1) + 0.39d * wurzel(p_k_glob1) * abweichung) * faktor;

            if (skala < 0) {
                skala = 0;
            }

            // form is the shape of a Weibull draw; weibull is (-ln(1 - zufall))^(1/form) divided
            // by exponential(gammln(1 + 1/form)), so sigma is skala times a random factor.
            // Example: skala 0.249 gives form ≈ 3.48.
            form = 0.88d + 42 * potenz(skala, 2);
            gammaWert = exponential(gammln(1 + 1 / form));
            zufall = naechsteZufallszahl(Functions.Rnd);
            // NextDouble can return 0, which makes the inner logarithm 0, the outer one negative
            // infinity and the draw 0, so sigma can be 0.
            weibull = 1 / gammaWert * exponential(1 / form * logarithmus(logarithmus(1 / (1 - zufall))));
            sigma = weibull * skala;

            sigmaDiffus = sigma * (15 * exponential(-0.15d * potenz(p_k_glob1 - 0.65d, 2))) - 14.08d
                          + 1.85d * (sigma - 0.42d) * sinus(4.71238898038469d * p_k_glob1);

            if (sigmaDiffus < 0) {
                sigmaDiffus = 0;
            }

            stufe = 1;

            // The returned value applies a correction weighted by (4/5)^1.5 ≈ 0.716. Example:
            // sigma 0.25 and ratio 0.6 give korrekturGlob = (0.6 - 0.325) × 0.4 = 0.11, so
            // sigmaGlob ≈ 0.25 × 1.079 ≈ 0.27.
            korrekturGlob = (0.6d - 1.3d * sigma) * (p_k_glob1 - 0.2d);
            sigmaGlob = sigma * (1 + potenz((5 - stufe) / 5d, 1.5d) * korrekturGlob);
            korrekturDiffus = 0.18d + (0.2d - sigmaDiffus) * (0.6d + 2.5d * potenz(mitte - 0.5d, 2));
            sigmaDiffusKorr = sigmaDiffus * (1 + potenz((5 - stufe) / 5d, 1.5d) * korrekturDiffus);
            differenz = obergrenze - sigmaDiffusKorr;

            // The correction can only widen the spread: a negative one, such as for ratios below
            // 0.2 while sigma is below about 0.46, is undone by raising sigmaGlob back to sigma.
            if (sigmaGlob < sigma) {
                sigmaGlob = sigma;
            }
            if (sigmaDiffusKorr < sigmaDiffus) {
                sigmaDiffusKorr = sigmaDiffus;
            }
            if (sigmaDiffusKorr > obergrenze) {
                sigmaDiffusKorr = obergrenze - 0.01d;
            }
            if (differenz < 0.01d) {
                sigmaDiffusKorr = obergrenze - 0.01d;
            }
            if (sigmaDiffusKorr < 0) {
                sigmaDiffusKorr = 0.0001d;
            }

            return sigmaGlob;
        }

        /// <summary>
        /// holt die Attenuation.
        /// </summary>
        /// <param name="p_k_glob"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double[] getattenuation(double p_k_glob) {


            double[] key;


            // key[0] sets how fast the lower bound in estimate_intterm moves with the spread and
            // key[1] the upper bound. A ratio at or below -0.1 or above 85 matches no band, leaves
            // both at 0 and makes the spread have no effect on the bounds.
            key = new double[1 + 1];

            if (p_k_glob > -0.1 & p_k_glob <= 0.3) {
                key[0] = -0.03;
                key[1] = 1.66;
            }
            if (p_k_glob > 0.3 & p_k_glob <= 0.6) {
                key[0] = 0.2;
                key[1] = 4.26;
            }
            if (p_k_glob > 0.6 & p_k_glob <= 0.9) {
                key[0] = 0.47;
                key[1] = 0.89;
            }
            if (p_k_glob > 0.9 & p_k_glob <= 85) {
                key[0] = 2;
                key[1] = 0.38;
            }
            return key;
        }

        /// <summary>
        /// holt Arr-Daten der a und b Daten.
        /// </summary>
        /// <param name="p_rgmin"></param>
        /// <param name="p_rgmax"></param>
        /// <param name="p_k_glob"></param>
        /// <param name="p_sigma_glob"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double[] getAunbB(double p_rgmin, double p_rgmax, double p_k_glob, double p_sigma_glob) {

            double[] key;
            double b;
            double n;
            double mn;
            double mu;
            double mnb;
            double mnf;
            double a;
            double mv;
            double v;
            double u;

            key = new double[3 + 1];

            // b is where k lies inside rgmin..rgmax (0 at the lower bound, 1 at the upper) and n
            // is the spread in units of that range. Example: k 0.55, range 0.4..0.7 and sigma 0.03
            // give b = 0.5 and n = 0.1.
            b = (p_k_glob - p_rgmin) / (p_rgmax - p_rgmin);
            n = p_sigma_glob / (p_rgmax - p_rgmin);

            // a and u are the means of two components. With n near 0 both sit near b (a = 0.99 b,
            // u = 0.99 b + 0.01); as n grows a moves toward 0 and u toward 1. Example continued: a
            // ≈ 0.48 and u ≈ 0.56.
            a = b * (0.01d + 0.98d * exponential(-60 * potenz(n, 3.3d)));
            u = (b - 1) * (0.01d + 0.98d * exponential(-11 * potenz(n, 2))) + 1;

            // mv, v, mnb and mnf are limits for the variances; mn starts at 0.014 and mu at 0.006
            // and each is lowered to the smaller limit. mv equals a(1 - a) times a/(1 + a), so for
            // a between 0 and 1 the variance stays below a(1 - a).
            mv = potenz(a, 2) * (1 - a) / (1 + a);
            v = potenz(u, 2) * (1 - u) / (1 + u);
            mnb = a * potenz(1 - a, 2) / (2 - a);
            mnf = u * potenz(1 - u, 2) / (2 - u);

            mn = 0.014d;
            mu = 0.006d;

            if (mn >= mv) {
                mn = mv;
            }
            if (mu >= v) {
                mu = v;
            }
            if (mn >= mnb) {
                mn = mnb;
            }
            if (mu >= mnf) {
                mu = mnf;
            }

            // key[0] and key[1] are the method-of-moments beta parameters for mean a and variance
            // mn, key[2] and key[3] those for mean u and variance mu; each is raised to at least
            // 1. Example continued: key[0] ≈ 0.48² × 0.52 / 0.014 - 0.48 ≈ 8.1.
            key[0] = potenz(a, 2) * (1 - a) / mn - a;
            if (key[0] < 1) {
                key[0] = 1;
            }

            key[2] = potenz(u, 2) * (1 - u) / mu - u;
            if (key[2] < 1) {
                key[2] = 1;
            }

            key[1] = (a * (1 - a) - mn) * (1 - a) / mn;
            if (key[1] < 1) {
                key[1] = 1;
            }

            key[3] = (u * (1 - u) - mu) * (1 - u) / mu;
            if (key[3] < 1) {
                key[3] = 1;
            }

            return key;
        }

        /// <summary>
        /// Holt Index-Arr.
        /// </summary>
        /// <param name="p_k_glob_intterm"></param>
        /// <param name="p_previous_ligoh"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static int[] getIndexARR(Object p_k_glob_intterm, double p_previous_ligoh) {
            // Finds where the previous hour's last minute value falls among the new minute values,
            // then draws an autocorrelated series until its index array holds 1 at that position.
            int[] key;
            double[] intterm = (double[])p_k_glob_intterm;
            double[] cg1 = new double[Konstanten.MinutenProStunde];
            double[] cg2 = new double[Konstanten.MinutenProStunde];
            int gefunden = 0;
            int position = 1;
            int wechsel = 1;

            double rt, u, r, i, p, rdn;

            // position starts at 1 and stays there when the previous value is at most the first
            // entry. The loop keeps the last k whose interval (intterm[k-1], intterm[k]] holds the
            // value, and a value above entry 59 maps to 59. The entries arrive unsorted, so
            // several intervals can match.
            if (p_previous_ligoh <= intterm[0]) {
                position = 1;
            }

            for (int k = 1; k <= 59; k++) {
                if (p_previous_ligoh > intterm[k - 1] & p_previous_ligoh <= intterm[k]) {
                    position = k;
                }
            }

            if (p_previous_ligoh > intterm[59]) {
                position = 59;
            }

            // With rt fixed at 1, u = 0.896 + 0.084 × e^-0.11 ≈ 0.971 is the step-to-step
            // correlation, r = sqrt(1 - u²) ≈ 0.238 so that u² + r² = 1, and i ≈ 34.3 is the lag
            // after which the correlation u^k has fallen by the factor e.
            rt = 1;
            u = 0.896d + 0.084d * exponential(-0.11d * rt);

            if (u > 0.99d) {
                u = 0.99d;
            }

            r = wurzel(1 - potenz(u, 2));
            i = -1 / logarithmus(u);

            p = 0;
            for (int m = 0; m < 2 * aufrunden(i); m++) {
                p = u * p + r * gasdev();
            }
            cg1[0] = p;

            // cg1 follows cg1[s] = u × cg1[s-1] + r × gasdev(), one value per minute, starting
            // from a single scaled draw at s = 0.
            for (int s = 0; s < Konstanten.MinutenProStunde; s++) {
                rdn = r * gasdev();

                if (s != 0) {
                    cg1[s] = u * cg1[s - 1] + rdn;
                } else {
                    cg1[s] = rdn;
                }
            }

            // The search ends at once if the first index array already holds 1 at position.
            key = (int[])indexArr(cg1);

            if (key[position] == 1) {
                gefunden = 1;
            }

            // Otherwise the series moves on one minute per round: the other buffer receives
            // entries 1..59 shifted down plus one new recursion step at the end, and wechsel swaps
            // the roles of cg1 and cg2. The loop has no upper bound on its rounds.
            while (gefunden == 0) {
                if (wechsel != 1) {
                    for (int s = 0; s < 59; s++) {
                        cg1[s] = cg2[s + 1];
                    }
                    cg1[59] = u * cg1[58] + r * gasdev();

                    key = (int[])indexArr(cg1);

                    if (key[position] == 1) {
                        gefunden = 1;
                    }
                    wechsel = 1;
                } else {
                    for (int s = 0; s < 59; s++) {
                        cg2[s] = cg1[s + 1];
                    }
                    cg2[59] = u * cg2[58] + r * gasdev();

                    key = (int[])indexArr(cg2);

                    if (key[position] == 1) {
                        gefunden = 1;
                    }
                    wechsel = 0;
                }
            }

            return key;
        }

        /// <summary>
        /// Holt ST-Arr.
        /// </summary>
        /// <param name="p_AundB"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double[] gett_stArr(object p_AundB) {
            // Builds a cumulative curve r on 41 grid points zw = 0, 1/40, ..., 1 and turns uniform
            // draws into values in 0..1 by inverting it. With gewicht at 0 the curve follows the
            // betai values for aundb[2] and aundb[3]; a result at or below -98 from either betai
            // call makes the point repeat the previous one.
            double[] aundb = (double[])p_AundB;
            double gewicht = 0;
            double gh = 0;
            double zo = 0;
            double[] zw, r, icq;
            double kz;

            zw = new double[40 + 1];
            r = new double[40 + 1];
            icq = new double[59 + 1];

            zw[0] = 0;
            zw[40] = 1;
            r[0] = 0;
            r[40] = 1;

            for (int d = 1; d <= 39; d++) {
                zw[d] = d / 40d;
                gh = betai(aundb[0], aundb[1], zw[d]);
                zo = betai(aundb[2], aundb[3], zw[d]);

                if (gh > -98 & zo > -98) {
                    r[d] = gewicht * gh + (1 - gewicht) * zo;
                } else {
                    r[d] = r[d - 1];
                }
            }

            // Each minute's uniform draw is located between r[zg-1] and r[zg] and interpolated
            // linearly between the matching grid points; the break keeps the first match, and if
            // no segment brackets the draw the minute stays 0. Example: r[20] = 0.4, r[21] = 0.6
            // and a draw of 0.5 give 0.5125.
            for (int j = 1; j <= Konstanten.MinutenProStunde; j++) {
                kz = naechsteZufallszahl(Functions.Rnd);

                for (int zg = 1; zg <= 40; zg++) {
                    if (kz >= r[zg - 1] & kz <= r[zg]) {
                        icq[j - 1] = zw[zg - 1] + (kz - r[zg - 1])
                                     * (zw[zg] - zw[zg - 1]) / (r[zg] - r[zg - 1]);
                        break;
                    }
                }
            }

            return icq;
        }

        /// <summary>
        /// Gibt die Attenuation wieder.
        /// </summary>
        /// <param name="p_k_glob"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object holeAttenuation(double p_k_glob) {
            // Returns the two-element attenuation array as object; estimate_intterm casts it back
            // to double[].
            return getattenuation(p_k_glob);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static double potenz(double a, double b) {
            return System.Math.Pow(a, b);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static double exponential(double a) {
            return System.Math.Exp(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt Arr-Daten der a und b Daten wieder.
        /// </summary>
        internal static object holeAundB(double p_rgmin, double p_rgmax, double p_k_glob, double p_sigma_glob) {
            // Returns the four beta parameters as object; estimate_intterm casts them back to
            // double[].
            return getAunbB(p_rgmin, p_rgmax, p_k_glob, p_sigma_glob);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt ST-Arr wieder.
        /// </summary>
        internal static object holeStArr(object a) {
            // Passes the parameter array through as object; gett_stArr casts it to double[].
            return gett_stArr(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt den Index-Arr wieder.
        /// </summary>
        internal static object holeIndexArr(object a, double p_previous_ligoh) {
            // Passes the minute values to getIndexARR, which casts them to double[];
            // estimate_intterm casts the returned array back to int[].
            return getIndexARR(a, p_previous_ligoh);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static double wurzel(double a) {
            return System.Math.Sqrt(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt die gammln wieder.
        /// </summary>
        internal static double gammln(double xx) {
            // Called once per call of estimate_sigmas to scale the Weibull draw.
            return Functions.gammln(xx);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt die NextDouble-Methode wieder.
        /// </summary>
        internal static double naechsteZufallszahl(object a) {
            // The argument must be a System.Random, here Functions.Rnd; NextDouble returns a value
            // in [0, 1).
            return ((Random)a).NextDouble();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt den Natürlichen Logarithmus wieder.
        /// </summary>
        internal static double logarithmus(double a) {
            // Math.Log gives negative infinity for 0, the case reached in estimate_sigmas when the
            // uniform draw is 0.
            return System.Math.Log(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static double sinus(double a) {
            return System.Math.Sin(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt die gasdev wieder.
        /// </summary>
        internal static double gasdev() {
            // Supplies the random steps of the autocorrelated series in getIndexARR.
            return Functions.gasdev();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static double aufrunden(double a) {
            // Turns the decay length in getIndexARR into a whole step count.
            return System.Math.Ceiling(a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt die getIndexArr wieder.
        /// </summary>
        internal static object indexArr(Object a) {
            // Casts to double[] before calling Functions.getIndexArr; both series buffers of
            // getIndexARR pass through here.
            return Functions.getIndexArr((double[])a);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        /// <summary>
        /// Gibt die betai wieder.
        /// </summary>
        internal static double betai(double a, double b, double X) {
            // Called with the grid points of gett_stArr as X and a parameter pair from getAunbB.
            return Functions.betai(a, b, X);
        }

        #endregion
    }
}
