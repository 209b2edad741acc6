/*
 * Builds a histogram of irradiance on the tilted plane, together with the mean ambient temperature
 * for each irradiance class, from either hourly or minute-resolution data. Both worker methods
 * follow the same path. They fetch hourly horizontal irradiance, derive hourly ambient
 * temperatures from it and the raw data, and convert irradiance to the tilted plane with Perez.
 * They then count each time step into a class while summing its temperature. A final pass turns
 * each class's temperature sum into a mean, and classes with no entries receive the highest
 * temperature seen. The worker methods fill a result object passed in by the caller and may
 * rewrite MaximaleEinstrahlung on the input parameters.
 */
using System;
using System.Collections.Generic;
using Galnelio.WetterdatenSynthese.Data;
using System.Runtime.CompilerServices;
using Galnelio.WetterdatenSynthese;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;
using Galnelio.WetterdatenSynthese.Data.Haeufigkeiten;
using Galnelio.WetterdatenSynthese.Minuten_Strahlungssynthese;

using Galnelio.ADConverter;


namespace Galnelio.WetterdatenSynthese
{
    /// <summary>
    /// Ermittelt und Synthetisiert Häufigkeiten in Diagrammform
    /// </summary>
    public static class Haeufigkeiten
    {
        /// <summary>
        /// Ermittelt Temperatur- und Einstrahlungsprofile
        /// </summary>
        /// <returns>Häufigkeiten Rückgabe</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [Obsolete("Bitte nicht mehr benutzen")]
        public static Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenRueckgabe GetHaeufigkeiten(Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            // Wraps the hourly evaluation in a new result object; GetHaeufigkeitenStundenWerte
            // assigns both arrays afresh with MaximaleEinstrahlung entries, so the lengths set
            // here do not reach the caller.
            HaeufigkeitenRueckgabe HaeufigkeitenRueckgabe = null;
            HaeufigkeitenRueckgabe = new HaeufigkeitenRueckgabe();
            HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit = new int[Konstanten.AnzahlStundenImJahr];
            HaeufigkeitenRueckgabe.Temperatur = new double[Konstanten.AnzahlStundenImJahr];
            GetHaeufigkeitenStundenWerte(HaeufigkeitenRueckgabe, p_HaeufigkeitenUebergabe);
            return HaeufigkeitenRueckgabe;
        }

        #region HaeufigkeitenStundenWerte
        /// <summary>
        /// Hourly variant: each hour of the year lands in exactly one irradiance class, and hours
        /// with zero irradiance fall into class 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void GetHaeufigkeitenStundenWerte(Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenRueckgabe p_HaeufigkeitenRueckgabe, Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            // The hourly horizontal values supply both the global series for the temperature model
            // and the daily sums passed alongside it; the same object is handed on to the Perez
            // conversion.
            var diffus_fraction_data_list = Stundenwerte.getStundenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe);
            var Anzahl = diffus_fraction_data_list.StundenWerte.Count;

            double[] G_Glob = new double[Anzahl];

            // The default is written back into the caller's parameter object, so it persists for
            // any later call with the same input.
            if (p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung <= 0)
            {
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung = Konstanten.AnzahlEinstrahlungsklassen;
            }
            // One class per unit of scaled irradiance, indices 0 to MaximaleEinstrahlung - 1; the
            // last class also collects every value above the range.
            p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit = new int[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung];
            p_HaeufigkeitenRueckgabe.Temperatur = new double[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung];

            for (int i = 0; i < Anzahl; i++)
            {
                G_Glob[i] = diffus_fraction_data_list.StundenWerte[i].G_G_hor_global;
            }
  
            double[] u = Stundenwerte.UmgebungsTemperaturStundenWerte(p_HaeufigkeitenUebergabe.Rohdaten.Temperaturwerte, p_HaeufigkeitenUebergabe.Rohdaten.Einstrahlungsdaten, G_Glob, p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Temperaturzone, p_HaeufigkeitenUebergabe.Rohdaten.Breitengrad, p_HaeufigkeitenUebergabe.Rohdaten.Laengengrad, diffus_fraction_data_list.E_G_hor_day_global, diffus_fraction_data_list.E_G_clear_hor_day_global);
            List<Einstrahlungsdaten> Perez = Galnelio.WetterdatenSynthese.GeneigteEbene.Umerechnung.Perez(p_HaeufigkeitenUebergabe, diffus_fraction_data_list);
            // Starting at 0 means that, if every hourly temperature is below zero, empty classes
            // end up at 0 rather than at the true maximum.
            double maxTemperatur = 0;
            int index;

            // Runs a fixed AnzahlStundenImJahr steps, so both u and Perez must hold at least that
            // many entries.
            for (var iAuswertung = 0; iAuswertung < Konstanten.AnzahlStundenImJahr; iAuswertung += 1)
            {
                if (maxTemperatur < u[iAuswertung])
                {
                    maxTemperatur = u[iAuswertung];
                }

                // The tilted-plane value is scaled by 1000 before binning; anything above
                // MaximaleEinstrahlung - 1 after scaling goes to the top class.
                if (Perez[iAuswertung].GesamtSchiefeEbende * 1000d > p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1)
                {
                    p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1]++;
                    p_HaeufigkeitenRueckgabe.Temperatur[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1] += u[iAuswertung];
                }
                else
                {
                    // Rounds half down: 0.2374 scales to 237.4, floor 237, remainder 0.4 ≤ 0.5, so
                    // class 237; 0.2376 gives remainder 0.6 and goes to class 238.
                    index = (int)Math.Floor(Perez[iAuswertung].GesamtSchiefeEbende * 1000d);
                    if (Perez[iAuswertung].GesamtSchiefeEbende * 1000d - index <= 0.5)
                    {
                        p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[index]++;
                        p_HaeufigkeitenRueckgabe.Temperatur[index] += u[iAuswertung];
                    }
                    else
                    {
                        p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[index + 1]++;
                        p_HaeufigkeitenRueckgabe.Temperatur[index + 1] += u[iAuswertung];
                    }
                }
            }

            int iWert = 0;
            // Overwrites each sum with its mean in place; the sum for an index is read before that
            // same index is written, so the pass is order-safe.
            foreach (double temperaturSumme in p_HaeufigkeitenRueckgabe.Temperatur)
            {
                if (p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[iWert] > 0)
                {
                    p_HaeufigkeitenRueckgabe.Temperatur[iWert] = temperaturSumme / p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[iWert];
                }
                else
                {
                    // Classes that never received a step get the highest temperature of the year
                    // instead of a division by zero.
                    p_HaeufigkeitenRueckgabe.Temperatur[iWert] = maxTemperatur;
                }
                iWert++;
            }
        }
        #endregion
        #region HaeufigkeitenMinutenWerte
        /// <summary>
        /// Minute variant: same histogram, but built from minute-resolution tilted-plane
        /// irradiance, without the ×1000 scaling, and with non-positive values left out of the
        /// counts.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void GetHaeufigkeitenMinutenWerte(Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenRueckgabe p_HaeufigkeitenRueckgabe, Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten.IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            var diffus_fraction_data_list = Stundenwerte.getStundenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe);
            // Minute-resolution horizontal irradiance is synthesised from the hourly values
            // fetched just before.
            List<StuendlicheMinuten_Data> minutenwerteEinstrahlungHorizontal = MinutenWerte.getMinutenWerteEinstahlungHorizontal(p_HaeufigkeitenUebergabe, diffus_fraction_data_list.StundenWerte);

            if (p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung <= 0)
            {
                p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung = Konstanten.AnzahlEinstrahlungsklassen;
            }

            var Anzahl = diffus_fraction_data_list.StundenWerte.Count;

            double[] G_Glob = new double[Anzahl];
            p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit = new int[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung];
            p_HaeufigkeitenRueckgabe.Temperatur = new double[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung];

            for (int i = 0; i < Anzahl; i++)
            {
                G_Glob[i] = diffus_fraction_data_list.StundenWerte[i].G_G_hor_global;
            }

            // The temperature model still works on hours; the minute series below is derived from
            // this hourly result.
            double[] u = Stundenwerte.UmgebungsTemperaturStundenWerte(p_HaeufigkeitenUebergabe.Rohdaten.Temperaturwerte, p_HaeufigkeitenUebergabe.Rohdaten.Einstrahlungsdaten, G_Glob, p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Temperaturzone, p_HaeufigkeitenUebergabe.Rohdaten.Breitengrad, p_HaeufigkeitenUebergabe.Rohdaten.Laengengrad, diffus_fraction_data_list.E_G_hor_day_global, diffus_fraction_data_list.E_G_clear_hor_day_global);

            int minute = 0;
            // Size of the minute array for a whole year: minutes per hour × hours per day × days
            // per year.
            int len = Konstanten.MinutenProStunde * Konstanten.AnzahlStundenAmTag * Konstanten.AnzahlTageImJahr;
            double[] temperaturMinuten = new double[len];
            // Repeats each hourly temperature across its minutes, so hour h fills slots
            // h·MinutenProStunde up to (h+1)·MinutenProStunde − 1.
            for (int stunde = 0; stunde < Konstanten.AnzahlStundenImJahr; stunde++)
            {
                for (var j = 0; j < Konstanten.MinutenProStunde; j++)
                {
                    temperaturMinuten[minute] = u[stunde];
                    minute++;
                }
            }

            var Perez = Galnelio.WetterdatenSynthese.GeneigteEbene.Umerechnung.Perez(p_HaeufigkeitenUebergabe, minutenwerteEinstrahlungHorizontal);
            double maxTemperatur = 0;
            int globTime = 0;
            // Driven by the number of Perez results, which must not exceed the length of
            // temperaturMinuten.
            for(int i = 0; i < Perez.Count; i++)
            {
                if (maxTemperatur < temperaturMinuten[i])
                {
                    maxTemperatur = temperaturMinuten[i];
                }

                // Here the value is compared to MaximaleEinstrahlung directly; values strictly
                // above it go to the top class and skip the rest of the step.
                if (Perez[i].GesamtSchiefeEbende > p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung)
                {
                    p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1]++;
                    p_HaeufigkeitenRueckgabe.Temperatur[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1] += temperaturMinuten[i];
                    continue;
                }

                globTime = (int)Math.Floor(Perez[i].GesamtSchiefeEbende);
                // Negative irradiance is clamped to class 0 for the index, but the later check on
                // a positive value keeps it out of the counts.
                if (globTime < 0)
                {
                    globTime = 0;
                }

                // Same half-down rounding as the hourly path: 12.3 goes to class 12, 12.7 to class
                // 13.
                if (Perez[i].GesamtSchiefeEbende - globTime <= 0.5)
                {
                    if (globTime < p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1)
                    {
                        // Steps with zero or negative irradiance are not counted, though they
                        // still raise maxTemperatur above.
                        if (Perez[i].GesamtSchiefeEbende > 0)
                        {
                            p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[globTime]++;
                            p_HaeufigkeitenRueckgabe.Temperatur[globTime] += temperaturMinuten[i];
                        }
                    }
                    else
                    {
                        // A value from MaximaleEinstrahlung - 1 up to MaximaleEinstrahlung is
                        // folded into the top class, so the index never exceeds the array.
                        p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1]++;
                        p_HaeufigkeitenRueckgabe.Temperatur[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1] += temperaturMinuten[i];
                    }
                }
                else
                {
                    if (globTime < p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1)
                    {
                        if (Perez[i].GesamtSchiefeEbende > 0)
                        {
                            p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[globTime + 1]++;
                            p_HaeufigkeitenRueckgabe.Temperatur[globTime + 1] += temperaturMinuten[i];
                        }
                    }
                    else
                    {
                        // Covers a value just below MaximaleEinstrahlung that would round up past
                        // the top class.
                        p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1]++;
                        p_HaeufigkeitenRueckgabe.Temperatur[p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung - 1] += temperaturMinuten[i];
                    }
                }
            }

            // Same averaging as the hourly path; empty classes take the highest minute temperature
            // seen.
            int iWert = 0;
            foreach (double temperaturSumme in p_HaeufigkeitenRueckgabe.Temperatur)
            {
                if (p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[iWert] > 0)
                {
                    p_HaeufigkeitenRueckgabe.Temperatur[iWert] = temperaturSumme / p_HaeufigkeitenRueckgabe.Einstrahlungshaeufigkeit[iWert];
                }
                else
                {
                    p_HaeufigkeitenRueckgabe.Temperatur[iWert] = maxTemperatur;
                }
                iWert++;
            }
        }
        #endregion
    }
}
