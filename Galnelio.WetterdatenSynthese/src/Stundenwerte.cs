/*
 * Builds a synthetic year of hourly horizontal irradiance, and separately hourly ambient
 * temperature, from monthly input data. Two public overloads unpack either a frequency-based or a
 * time-step-based parameter object into one private worker. The worker reseeds the shared random
 * generator, then walks month by month, day by day and hour by hour. For each month it derives a
 * monthly and then a daily clearness index, for each day an hourly index, and for each hour a
 * split of the irradiance. Daily sums and hourly records are collected in calendar order in one
 * result list. The temperature method chains three TemperatureSynthesis steps over monthly
 * temperatures and irradiance arrays.
 */
namespace Galnelio.WetterdatenSynthese
{
    using System;
    using System.Runtime.CompilerServices;

    using Galnelio.WetterdatenSynthese.ClearnessIndex;
    using Galnelio.WetterdatenSynthese.Data;
    using Galnelio.WetterdatenSynthese.Interface;
    using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;
    using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;
    using Galnelio.WetterdatenSynthese.Temperature;

    /// <summary>
    /// Die Stundenwerte Klasse.
    /// </summary>
    internal static class Stundenwerte
    {
        #region Methods

        /// <summary>
        /// Die Gets the stunden werte einstahlung horizontal.
        /// </summary>
        /// <param name="p_HaeufigkeitenUebergabe">Das Haeufigkeiten uebergabe.</param>
        /// <returns>Diffus_Fraction_DataList.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Diffus_Fraction_DataList getStundenWerteEinstahlungHorizontal(
            IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            // Latitude, longitude and the monthly irradiance come from Rohdaten, and all other
            // inputs from HaeufigkeitenParameter.
            return getStundenWerteEinstahlungHorizontal(
                p_HaeufigkeitenUebergabe.Rohdaten.Breitengrad,
                p_HaeufigkeitenUebergabe.Rohdaten.Laengengrad,
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Zeitzone,
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull,
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Truebungszone,
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.TruebungFourier,
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Zufallszahleninitialisierung,
                p_HaeufigkeitenUebergabe.Rohdaten.Einstrahlungsdaten);
        }

        /// <summary>
        /// Die Gets the stunden werte einstahlung horizontal.
        /// </summary>
        /// <param name="p_ZeitschritteUebergabe">Das Zeitschritte uebergabe.</param>
        /// <returns>Diffus_Fraction_DataList.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Diffus_Fraction_DataList getStundenWerteEinstahlungHorizontal(
            IZeitschritteUebergabe p_ZeitschritteUebergabe)
        {
            // Passes the same fields as the other overload, but taken from ZeitschritteParameter,
            // so equal inputs give equal output through either entry point.
            return getStundenWerteEinstahlungHorizontal(
                p_ZeitschritteUebergabe.Rohdaten.Breitengrad,
                p_ZeitschritteUebergabe.Rohdaten.Laengengrad,
                p_ZeitschritteUebergabe.ZeitschritteParameter.Zeitzone,
                p_ZeitschritteUebergabe.ZeitschritteParameter.HoeheUeberNormalNull,
                p_ZeitschritteUebergabe.ZeitschritteParameter.Truebungszone,
                p_ZeitschritteUebergabe.ZeitschritteParameter.TruebungFourier,
                p_ZeitschritteUebergabe.ZeitschritteParameter.Zufallszahleninitialisierung,
                p_ZeitschritteUebergabe.Rohdaten.Einstrahlungsdaten);
        }

        /// <summary>
        /// Die Gets the stunden werte einstahlung horizontal.
        /// </summary>
        /// <param name="p_Breitengrad">Der Breitengrad.</param>
        /// <param name="p_Laengengrad">Der Laengengrad.</param>
        /// <param name="p_Zeitzone">Die Zeitzone.</param>
        /// <param name="p_HoeheUeberNormalNull">Die Hoehe ueber normal null.</param>
        /// <param name="p_Truebungszone">Die Truebungszone.</param>
        /// <param name="p_TruebungFourier">Die Truebung fourier.</param>
        /// <param name="p_Zufallszahleninitialisierung">Die Zufallszahleninitialisierung.</param>
        /// <param name="p_EinstrahlungsdatenMonat">Das Einstrahlungsdaten monat.</param>
        /// <returns>Diffus_Fraction_DataList.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Diffus_Fraction_DataList getStundenWerteEinstahlungHorizontal(
            double p_Breitengrad,
            double p_Laengengrad,
            double p_Zeitzone,
            double p_HoeheUeberNormalNull,
            object p_Truebungszone,
            object p_TruebungFourier,
            int p_Zufallszahleninitialisierung,
            object p_EinstrahlungsdatenMonat)
        {
            Diffus_Fraction_DataList diffFractionData;
            int tagImJahr;
            int stundeImJahr;
            double wertExtraterrestrisch;
            double monatlicherClearnessIndex;
            ClearnessIndex_Taeglich_Data clearnessIndex_Taeglich_Data;
            ClearnessIndex_Stuendlich_Data clearnessIndex_Stuendlich_Data;
            Diffus_Fraction_Data diffusFractionData;

            // Functions.Rnd is static and is replaced on every call, so each run with the same
            // seed starts from the same random sequence regardless of earlier calls.
            Functions.Rnd = new Random(p_Zufallszahleninitialisierung);
            diffFractionData = new Diffus_Fraction_DataList();
            // Both counters are 1-based and run across the whole year. With AnzahlStundenAmTag
            // hours per day, the first hour of day 2 gets stundeImJahr = 1 + AnzahlStundenAmTag.
            tagImJahr = 1;
            stundeImJahr = 1;

            // monat is 0-based for indexing the monthly input array and is passed as monat + 1
            // wherever a month number is expected.
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                wertExtraterrestrisch = extraterrestrischen_Horizontalstrahlung.BerechneMonatswert(
                    p_Breitengrad,
                    p_Laengengrad,
                    p_Zeitzone,
                    monat + 1);
                // The object must be a double[] with at least AnzahlMonateImJahr entries,
                // otherwise the cast or the index throws.
                monatlicherClearnessIndex = ClearnessIndexTaeglich.BerechneMonatlichenClearnesIndex(
                    ((double[])p_EinstrahlungsdatenMonat)[monat],
                    wertExtraterrestrisch);
                // Both object parameters are cast on each use here and below, so they must
                // actually hold a Truebungszone and a FourierKoeffizienten.
                clearnessIndex_Taeglich_Data = ClearnessIndexTaeglich.BerechneMonatweise_ClearnessIndex_Taeglich(
                    monat + 1,
                    monatlicherClearnessIndex,
                    Konstanten.Regressionskoeffizient_Europa_1_Ordung,
                    Konstanten.Regressionskoeffizient_Europa_2_Ordnung,
                    (Truebungszone)p_Truebungszone,
                    (FourierKoeffizienten)p_TruebungFourier,
                    p_HoeheUeberNormalNull,
                    p_Breitengrad,
                    p_Laengengrad,
                    p_Zeitzone);

                // The daily arrays of clearnessIndex_Taeglich_Data are indexed by day of month, so
                // they need at least GetTageImMonat entries for this month.
                for (int tag = 0; tag < Functions.GetTageImMonat(monat + 1); tag++)
                {
                    // Spreads this day's daily index into hourly values. It uses tagImJahr before
                    // that counter is advanced further down.
                    clearnessIndex_Stuendlich_Data = ClearnessIndexStuendlich.BerechneTaeglich_ClearnessIndex_Stuendlich(
                        p_Breitengrad,
                        p_Laengengrad,
                        p_Zeitzone,
                        tagImJahr,
                        p_HoeheUeberNormalNull,
                        (Truebungszone)p_Truebungszone,
                        (FourierKoeffizienten)p_TruebungFourier,
                        clearnessIndex_Taeglich_Data.kd_global_Taeglich_Im_Monat[tag]);
                    clearnessIndex_Stuendlich_Data.Tag = tagImJahr;
                    clearnessIndex_Stuendlich_Data.Monat = monat + 1;

                    // Daily sums are stored by day of year. For example, after a 31-day first
                    // month, the first day of month two has tagImJahr 32 and writes index 31, so
                    // these arrays must cover the whole year.
                    diffFractionData.E_G_hor_day_global[tagImJahr - 1] = clearnessIndex_Taeglich_Data.E_G_hor_day_global_ImMonat[tag];
                    diffFractionData.E_G_clear_hor_day_global[tagImJahr - 1] = clearnessIndex_Taeglich_Data.E_G_clear_hor_day_global[tag];
                    // Incremented only after the stores, so both the hourly calculation and the
                    // array index refer to the current day.
                    tagImJahr++;

                    for (int stunde = 0; stunde < Konstanten.AnzahlStundenAmTag; stunde++)
                    {
                        // stundeImJahr is passed before its increment below, so the first hour of
                        // the year is 1.
                        diffusFractionData = Diffus_Fraction.BerechneStuendlicheEinstrahlungsaufteilung(
                            (Truebungszone)p_Truebungszone,
                            clearnessIndex_Stuendlich_Data.kh_global[stunde],
                            stundeImJahr,
                            clearnessIndex_Stuendlich_Data.G_G_hor_global[stunde],
                            clearnessIndex_Stuendlich_Data.SonnenStand[stunde]);
                        diffusFractionData.kh_global = clearnessIndex_Stuendlich_Data.kh_global[stunde];
                        stundeImJahr++;
                        // Divided by 1000 before storing; for example, 650 becomes 0.65.
                        diffusFractionData.G_G_clear_hor_global = clearnessIndex_Stuendlich_Data.G_G_clear_hor_global[stunde] / 1000.0;
                        // Stunde is 1-based within the day. Tag holds the day of year, not the day
                        // of month, because it is copied from the value set to tagImJahr above.
                        diffusFractionData.Stunde = stunde + 1;
                        diffusFractionData.Tag = clearnessIndex_Stuendlich_Data.Tag;
                        diffusFractionData.Monat = clearnessIndex_Stuendlich_Data.Monat;
                        // Records are appended strictly in time order, so a record's position in
                        // StundenWerte equals its stundeImJahr minus one.
                        diffFractionData.StundenWerte.Add(diffusFractionData);
                    }
                }
            }

            return diffFractionData;
        }

        /// <summary>
        /// Computes hourly ambient temperature in three dependent passes: a first hourly estimate,
        /// a derived series from that estimate, and a corrected result built from the monthly
        /// temperatures and both intermediates.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static double[] UmgebungsTemperaturStundenWerte(
            double[] p_Temperaturwerte,
            double[] p_E_G_hor_month_global,
            double[] p_G_G_hor_Stuendlich,
            int p_Temperaturzone,
            double p_GeoBreite_grad,
            double p_GeoLaenge_grad,
            double[] p_E_G_hor_day_global,
            double[] p_E_G_clear_hor_day_global)
        {
            double[] Ta_4;
            double[] Ta_8;
            double[] ta_Hour;

            // The first pass combines location, the monthly temperatures, the temperature zone and
            // irradiance at monthly, daily and hourly resolution.
            Ta_4 = TemperatureSynthesis.getTa_Hour(
                p_GeoBreite_grad,
                p_GeoLaenge_grad,
                p_Temperaturwerte,
                p_Temperaturzone,
                p_E_G_hor_month_global,
                p_E_G_hor_day_global,
                p_E_G_clear_hor_day_global,
                p_G_G_hor_Stuendlich);
            // getTa_Sum works on the first pass alone.
            Ta_8 = TemperatureSynthesis.getTa_Sum(Ta_4);
            // Must come last because it needs both Ta_4 and Ta_8, together with the original
            // monthly temperatures.
            ta_Hour = TemperatureSynthesis.getTa_Hour_Korregiert(p_Temperaturwerte, Ta_4, Ta_8);
            return ta_Hour;
        }
        #endregion
    }
}
