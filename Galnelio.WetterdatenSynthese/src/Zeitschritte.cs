/*
 * Builds time series of solar irradiance on a tilted plane, together with ambient temperature,
 * from the raw weather data in an IZeitschritteUebergabe, at hourly, minute or quarter-hour
 * resolution. Each path first gets hourly horizontal irradiance from Stundenwerte, feeds it with
 * the raw temperatures and site data into the hourly temperature synthesis, and then converts
 * irradiance to the tilted plane with Umerechnung.Perez. The quarter-hour path runs the minute
 * path into a separate result and averages it in blocks of 15. Results are written into the passed
 * return object, whose arrays are replaced, and that same object is returned.
 */
using Galnelio.WetterdatenSynthese.Data;
using Galnelio.WetterdatenSynthese.Data.Zeitschritte;
using Galnelio.WetterdatenSynthese.GeneigteEbene;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Galnelio.WetterdatenSynthese
{
    public static class Zeitschritte
    {
        /// <summary>
        /// Public wrapper that creates a fresh result object and fills it through the internal
        /// hourly overload.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [Obsolete("Bitte nicht mehr benutzen")]
        public static IZeitschritteRueckgabe GetZeitschritteStunden(IZeitschritteUebergabe p_ZeitschrittenUebergabe)
        {
            ZeitschritteRueckgabe rueckgabe = new ZeitschritteRueckgabe();
            // This preset array is discarded, because the internal overload assigns a new
            // Temperatur array sized by the Perez result.
            rueckgabe.Temperatur = new double[Konstanten.AnzahlStundenImJahr];

            GetZeitschritteStunden(rueckgabe, p_ZeitschrittenUebergabe);

            return rueckgabe;
        }

        /// <summary>
        /// Fills the hourly result: the three tilted-plane irradiance components scaled by 1000,
        /// plus the synthesized temperature for the same hour index.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static IZeitschritteRueckgabe GetZeitschritteStunden(IZeitschritteRueckgabe p_ZeitschritteRueckgabe, IZeitschritteUebergabe p_ZeitschrittenUebergabe)
        {
            // Sim is used twice: its hourly values feed the temperature synthesis, and the whole
            // list, including the daily sums, goes into the Perez conversion.
            Diffus_Fraction_DataList Sim = Stundenwerte.getStundenWerteEinstahlungHorizontal(p_ZeitschrittenUebergabe);

            double[] Einstr = new double[Sim.StundenWerte.Count];
            for (int i = 0; i < Sim.StundenWerte.Count; i++)
            {
                // The horizontal global value is multiplied by 1000 before it is passed to the
                // temperature synthesis; for example, 0.45 becomes 450.
                Einstr[i] = Sim.StundenWerte[i].G_G_hor_global * 1000;
            }

            // The temperature synthesis also receives Sim's daily global and clear-sky sums, so
            // temperature and irradiance come from the same simulated data.
            double[] temperaturStunden = Stundenwerte.UmgebungsTemperaturStundenWerte(p_ZeitschrittenUebergabe.Rohdaten.Temperaturwerte, p_ZeitschrittenUebergabe.Rohdaten.Einstrahlungsdaten, Einstr, p_ZeitschrittenUebergabe.ZeitschritteParameter.Temperaturzone, p_ZeitschrittenUebergabe.Rohdaten.Breitengrad, p_ZeitschrittenUebergabe.Rohdaten.Laengengrad, Sim.E_G_hor_day_global, Sim.E_G_clear_hor_day_global);

            List<Einstrahlungsdaten> Einstrahlungsdaten = Umerechnung.Perez(p_ZeitschrittenUebergabe, Sim);

            // All four arrays take the Perez count, so every output series has the same length.
            p_ZeitschritteRueckgabe.DiffusSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.GesamtSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.Temperatur = new double[Einstrahlungsdaten.Count];
            // The temperature is matched to the irradiance by index, so temperaturStunden must be
            // at least as long as the Perez result.
            for (int i = 0; i < Einstrahlungsdaten.Count; i++)
            {
                // The same factor of 1000 as for Einstr is applied to each Perez component.
                p_ZeitschritteRueckgabe.DiffusSchiefeEbende[i] = Einstrahlungsdaten[i].DiffusSchiefeEbende * 1000;
                p_ZeitschritteRueckgabe.GesamtSchiefeEbende[i] = Einstrahlungsdaten[i].GesamtSchiefeEbende * 1000;
                p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende[i] = Einstrahlungsdaten[i].RefkletiertSchiefeEbende * 1000;
                p_ZeitschritteRueckgabe.Temperatur[i] = temperaturStunden[i];
            }

            return p_ZeitschritteRueckgabe;
        }

        /// <summary>
        /// Same steps as the hourly path, except that irradiance is synthesized per minute from the
        /// hourly values and temperature is spread to minutes.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static IZeitschritteRueckgabe GetZeitschritteMinuten(IZeitschritteRueckgabe p_ZeitschritteRueckgabe, IZeitschritteUebergabe p_ZeitschrittenUebergabe)
        {
            Diffus_Fraction_DataList Sim = Stundenwerte.getStundenWerteEinstahlungHorizontal(p_ZeitschrittenUebergabe);

            // The minute synthesis is built from Sim.StundenWerte, so it uses the same hourly
            // horizontal values as the temperature synthesis.
            List<Minuten_Strahlungssynthese.StuendlicheMinuten_Data> Minuten = MinutenWerte.getMinutenWerteEinstahlungHorizontal(p_ZeitschrittenUebergabe, Sim.StundenWerte);

            double[] Einstr = new double[Sim.StundenWerte.Count];
            for (int i = 0; i < Sim.StundenWerte.Count; i++)
            {
                Einstr[i] = Sim.StundenWerte[i].G_G_hor_global * 1000;
            }

            double[] temperaturStunden = Stundenwerte.UmgebungsTemperaturStundenWerte(p_ZeitschrittenUebergabe.Rohdaten.Temperaturwerte, p_ZeitschrittenUebergabe.Rohdaten.Einstrahlungsdaten, Einstr, p_ZeitschrittenUebergabe.ZeitschritteParameter.Temperaturzone, p_ZeitschrittenUebergabe.Rohdaten.Breitengrad, p_ZeitschrittenUebergabe.Rohdaten.Laengengrad, Sim.E_G_hor_day_global, Sim.E_G_clear_hor_day_global);

            int minutenIndex = 0;
            // 525600 = 8760 hours * 60. Each hourly temperature is repeated unchanged for all 60
            // minutes of its hour, so temperaturStunden must hold at least 8760 values.
            double[] TemperaturMinuten = new double[Konstanten.AnzahlMinutenImJahr];

            for (int stunde = 0; stunde < Konstanten.AnzahlStundenImJahr; stunde++)
            {
                for (int minute = 0; minute < Konstanten.MinutenProStunde; minute++)
                {
                    // Minute indices 0 to 59 take hour 0, 60 to 119 take hour 1, and so on, since
                    // minutenIndex only rises by one per inner step.
                    TemperaturMinuten[minutenIndex] = temperaturStunden[stunde];
                    minutenIndex++;
                }
            }

            // Perez runs on the minute list here, so Einstrahlungsdaten.Count is the minute count,
            // and it also sets the length of the output arrays.
            List<Einstrahlungsdaten> Einstrahlungsdaten = Umerechnung.Perez(p_ZeitschrittenUebergabe, Minuten);

            p_ZeitschritteRueckgabe.DiffusSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.GesamtSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende = new double[Einstrahlungsdaten.Count];
            p_ZeitschritteRueckgabe.Temperatur = new double[Einstrahlungsdaten.Count];

            for (int i = 0; i < Einstrahlungsdaten.Count; i++)
            {
                // The minute components are copied as Perez returns them, with no factor applied.
                p_ZeitschritteRueckgabe.DiffusSchiefeEbende[i] = Einstrahlungsdaten[i].DiffusSchiefeEbende;
                p_ZeitschritteRueckgabe.GesamtSchiefeEbende[i] = Einstrahlungsdaten[i].GesamtSchiefeEbende;
                p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende[i] = Einstrahlungsdaten[i].RefkletiertSchiefeEbende;
                // TemperaturMinuten has a fixed length, so this index lookup needs
                // Einstrahlungsdaten.Count to be at most AnzahlMinutenImJahr.
                p_ZeitschritteRueckgabe.Temperatur[i] = TemperaturMinuten[i];
            }

            return p_ZeitschritteRueckgabe;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static IZeitschritteRueckgabe GetZeitschritteFuenfZehnMinuten(IZeitschritteRueckgabe p_ZeitschritteRueckgabe, IZeitschritteUebergabe p_ZeitschrittenUebergabe)
        {
            // The minute series goes into this separate object so that the four arrays of
            // p_ZeitschritteRueckgabe can hold the averaged quarter-hour slots.
            IZeitschritteRueckgabe minutenZeitschritte = ZeitschritteRueckgabe.Create();
            // 35040 is 525600 minutes / 15, one slot per quarter hour of a 365-day year. A longer
            // minute series would run viertelstunde past the end of these arrays.
            p_ZeitschritteRueckgabe.DiffusSchiefeEbende = new double[35040];
            p_ZeitschritteRueckgabe.GesamtSchiefeEbende = new double[35040];
            p_ZeitschritteRueckgabe.Temperatur = new double[35040];
            p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende = new double[35040];

            // Fills minutenZeitschritte; the loop below reads all four of its arrays over the
            // length of GesamtSchiefeEbende.
            GetZeitschritteMinuten(minutenZeitschritte, p_ZeitschrittenUebergabe);

            // viertelstunde is the output slot being filled; minutenImBlock counts the minutes
            // summed into that slot so far.
            int viertelstunde = 0;
            int minutenImBlock = 0;

            double Tempsum = 0;
            double Refsum = 0;
            double GesamsschiefeSum = 0;
            double Diffusschiefesum = 0;
            for (int i = 0; i < minutenZeitschritte.GesamtSchiefeEbende.GetLength(0); i++)
            {
                minutenImBlock++;

                Tempsum += minutenZeitschritte.Temperatur[i];
                GesamsschiefeSum += minutenZeitschritte.GesamtSchiefeEbende[i];
                Diffusschiefesum += minutenZeitschritte.DiffusSchiefeEbende[i];
                Refsum += minutenZeitschritte.RefkletiertSchiefeEbende[i];

                // The last minute always closes a block, even an incomplete one, and that block is
                // still divided by 15. minutenImBlock is reset here, so when the last minute also
                // completes a full block, the minutenImBlock == 15 branch below does not write it a
                // second time.
                if (i == minutenZeitschritte.GesamtSchiefeEbende.GetLength(0) - 1)
                {
                    // Every block is averaged by dividing by 15; for example, 15 minutes at 10.0
                    // degrees give 150 / 15 = 10.0.
                    p_ZeitschritteRueckgabe.Temperatur[viertelstunde] = (double)Tempsum / 15;
                    p_ZeitschritteRueckgabe.DiffusSchiefeEbende[viertelstunde] = (double)Diffusschiefesum / 15;
                    p_ZeitschritteRueckgabe.GesamtSchiefeEbende[viertelstunde] = (double)GesamsschiefeSum / 15;
                    p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende[viertelstunde] = (double)Refsum / 15;
                    minutenImBlock = 0;
                    Tempsum = 0;
                    GesamsschiefeSum = 0;
                    Diffusschiefesum = 0;
                    Refsum = 0;
                    viertelstunde++;
                }
                // After 15 summed minutes, the four averages are written to the current slot and
                // all sums restart at zero for the next slot; minutes 0 to 14 fill slot 0, and
                // minutes 15 to 29 fill slot 1.
                if (minutenImBlock == 15)
                {
                    p_ZeitschritteRueckgabe.Temperatur[viertelstunde] = (double)Tempsum / 15;
                    p_ZeitschritteRueckgabe.DiffusSchiefeEbende[viertelstunde] = (double)Diffusschiefesum / 15;
                    p_ZeitschritteRueckgabe.GesamtSchiefeEbende[viertelstunde] = (double)GesamsschiefeSum / 15;
                    p_ZeitschritteRueckgabe.RefkletiertSchiefeEbende[viertelstunde] = (double)Refsum / 15;
                    minutenImBlock = 0;
                    Tempsum = 0;
                    GesamsschiefeSum = 0;
                    Diffusschiefesum = 0;
                    Refsum = 0;
                    viertelstunde++;
                }
                else
                {
                    // This only moves on to the next minute, which the loop would do anyway.
                    continue;
                }
            }

            return p_ZeitschritteRueckgabe;
        }

        /// <summary>
        /// Adds up every value of GesamtSchiefeEbende and divides the total by 1000; a null result
        /// object gives 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static double GetJahreSumme(IZeitschritteRueckgabe p_ZeitschritteRueckgabe)
        {
            double summgesamt = 0;

            if (p_ZeitschritteRueckgabe != null)
            {
                double[] werte = p_ZeitschritteRueckgabe.GesamtSchiefeEbende;
                for (int i = 0; i < werte.Length; i++)
                {
                    double kwhfloat = werte[i];
                    summgesamt = summgesamt + kwhfloat;
                }
                // For example, 8760 hourly values of 500 add up to 4380000, which returns 4380.
                return summgesamt / 1000; ;
            }
            else
            {
                return summgesamt / 1000;
            }
        }
    }
}
