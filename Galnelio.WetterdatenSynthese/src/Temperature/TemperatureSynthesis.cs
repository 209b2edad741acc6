namespace Galnelio.WetterdatenSynthese.Temperature
{
    using System;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Synthese der stündlichen Umgebungstemperatur aus den Monatsmitteln, der Temperaturzone und
    /// der Einstrahlung des Tages. Aufgerufen in drei Schritten (Stundenwerte.UmgebungsTemperaturStundenWerte):
    /// getTa_Hour liefert einen ersten Stundenverlauf, getTa_Sum dessen Monatssummen und
    /// getTa_Hour_Korregiert verschiebt jeden Monat so, dass sein Mittel dem vorgegebenen Monatsmittel gleicht.
    /// </summary>
    internal static class TemperatureSynthesis
    {
        #region Konstanten

        /// <summary>
        /// Faktor auf die Tagesschwankung je Temperaturzone 1 (maritim) bis 5 (kontinental);
        /// jede andere Zone nimmt 1.
        /// </summary>
        private static readonly double[] TagesgangFaktorZone = { 0.7, 0.85, 1.0, 1.15, 1.3 };

        /// <summary>
        /// Grundschwankung in K und Zuwachs in K je kWh/m² Tageseinstrahlung.
        /// </summary>
        private const double TagesgangGrund = 2.0;
        private const double TagesgangJeKWh = 1.5;

        /// <summary>
        /// Das Maximum liegt so viele Stunden nach dem Sonnenhöchststand (Nachmittag).
        /// </summary>
        private const double MaximumNachMittag = 3.0;

        /// <summary>
        /// Tagesoffset in K je Einheit Abweichung des Tages-Klarheitsverhältnisses vom Monatsmittel:
        /// im Winter (kleine Klarhimmelseinstrahlung) kühlen klare Tage ab, im Sommer erwärmen sie.
        /// </summary>
        private const double KlarheitOffsetWinter = -3.0;
        private const double KlarheitOffsetSommer = 6.0;

        #endregion

        #region Methoden

        /// <summary>
        /// Erster stündlicher Temperaturverlauf (8760 Werte) aus Monatsmitteln, Zone und Einstrahlung.
        /// </summary>
        /// <param name="p_GeoBreite_grad">Geografische Breite in Grad (Tageslänge).</param>
        /// <param name="p_GeoLaenge_grad">Geografische Länge in Grad (nicht benötigt: die Tageszeit des
        /// Sonnenhöchststandes wird aus der Stundeneinstrahlung selbst bestimmt).</param>
        /// <param name="p_Temperaturwerte">Zwölf Monatsmittel der Temperatur in °C.</param>
        /// <param name="p_Temperaturzone">Temperaturzone 1 bis 5.</param>
        /// <param name="p_E_G_hor_month_global">Zwölf Monatssummen der Einstrahlung.</param>
        /// <param name="p_E_G_hor_day_global">Tagessummen der Globalstrahlung in kWh/m² (365).</param>
        /// <param name="p_E_G_clear_hor_day_global">Tagessummen bei klarem Himmel in kWh/m² (365).</param>
        /// <param name="p_G_G_hor_Stuendlich">Stündliche Globalstrahlung (8760, Einheit beliebig).</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static double[] getTa_Hour(
            double p_GeoBreite_grad,
            double p_GeoLaenge_grad,
            double[] p_Temperaturwerte,
            int p_Temperaturzone,
            double[] p_E_G_hor_month_global,
            double[] p_E_G_hor_day_global,
            double[] p_E_G_clear_hor_day_global,
            double[] p_G_G_hor_Stuendlich)
        {
            int anzahlTage = p_E_G_hor_day_global.Length;
            double[] tagesMittel = new double[anzahlTage];
            double[] tagesSchwankung = new double[anzahlTage];
            double[] sonnenaufgang = new double[anzahlTage];
            double[] ta_Hour = new double[anzahlTage * Konstanten.AnzahlStundenAmTag];

            double zonenFaktor = (p_Temperaturzone >= 1 && p_Temperaturzone <= TagesgangFaktorZone.Length)
                ? TagesgangFaktorZone[p_Temperaturzone - 1]
                : 1.0;
            double mittag = StundeDesSonnenhoechststandes(p_G_G_hor_Stuendlich, anzahlTage);

            // Größte Klarhimmels-Tagessumme des Jahres: Maß für die Jahreszeit an jedem Tag.
            double maxKlar = 0;
            for (int tag = 0; tag < anzahlTage; tag++)
            {
                maxKlar = Math.Max(maxKlar, p_E_G_clear_hor_day_global[tag]);
            }

            // Klarheitsverhältnis der Tage und dessen Mittel je Monat.
            double[] klarheit = new double[anzahlTage];
            double[] klarheitMonat = new double[Konstanten.AnzahlMonateImJahr];
            int ersterTag = 0;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int tageImMonat = Functions.GetTageImMonat(monat + 1);
                for (int tag = ersterTag; tag < ersterTag + tageImMonat && tag < anzahlTage; tag++)
                {
                    klarheit[tag] = p_E_G_clear_hor_day_global[tag] > 0 ? p_E_G_hor_day_global[tag] / p_E_G_clear_hor_day_global[tag] : 0;
                    klarheitMonat[monat] += klarheit[tag] / tageImMonat;
                }
                ersterTag += tageImMonat;
            }

            ersterTag = 0;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int tageImMonat = Functions.GetTageImMonat(monat + 1);
                for (int tag = ersterTag; tag < ersterTag + tageImMonat && tag < anzahlTage; tag++)
                {
                    double jahreszeit = maxKlar > 0 ? p_E_G_clear_hor_day_global[tag] / maxKlar : 0.5;
                    double offsetFaktor = KlarheitOffsetWinter + (KlarheitOffsetSommer - KlarheitOffsetWinter) * jahreszeit;

                    tagesMittel[tag] = InterpoliertesTagesmittel(p_Temperaturwerte, tag)
                                       + offsetFaktor * (klarheit[tag] - klarheitMonat[monat]);
                    tagesSchwankung[tag] = zonenFaktor * (TagesgangGrund + TagesgangJeKWh * Math.Max(p_E_G_hor_day_global[tag], 0));
                    sonnenaufgang[tag] = mittag - Tageslaenge(p_GeoBreite_grad, tag + 1) / 2.0;
                }
                ersterTag += tageImMonat;
            }

            // Tagesgang: von Tmin beim Sonnenaufgang cosinusförmig auf Tmax am Nachmittag, dann
            // bis zum Sonnenaufgang des Folgetages auf dessen Tmin. Stunden vor dem Sonnenaufgang
            // gehören zum abfallenden Ast des Vortages.
            for (int tag = 0; tag < anzahlTage; tag++)
            {
                int vortag = (tag + anzahlTage - 1) % anzahlTage;
                int folgetag = (tag + 1) % anzahlTage;
                double tMin = tagesMittel[tag] - tagesSchwankung[tag] / 2.0;
                double tMax = tagesMittel[tag] + tagesSchwankung[tag] / 2.0;
                double zeitMax = mittag + MaximumNachMittag;

                for (int stunde = 0; stunde < Konstanten.AnzahlStundenAmTag; stunde++)
                {
                    double t = stunde;
                    double wert;
                    if (t < sonnenaufgang[tag])
                    {
                        // Abfallender Ast des Vortages bis zum heutigen Minimum.
                        double vortagMax = tagesMittel[vortag] + tagesSchwankung[vortag] / 2.0;
                        wert = Abfall(t + 24.0, zeitMax, sonnenaufgang[tag] + 24.0, vortagMax, tMin);
                    }
                    else if (t <= zeitMax)
                    {
                        double anteil = (t - sonnenaufgang[tag]) / (zeitMax - sonnenaufgang[tag]);
                        wert = tMin + (tMax - tMin) * (1.0 - Math.Cos(Math.PI * anteil)) / 2.0;
                    }
                    else
                    {
                        double folgeMin = tagesMittel[folgetag] - tagesSchwankung[folgetag] / 2.0;
                        wert = Abfall(t, zeitMax, sonnenaufgang[folgetag] + 24.0, tMax, folgeMin);
                    }
                    ta_Hour[tag * Konstanten.AnzahlStundenAmTag + stunde] = wert;
                }
            }

            return ta_Hour;
        }

        /// <summary>
        /// Monatssummen (12) eines stündlichen Verlaufs.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static double[] getTa_Sum(double[] p_Ta_Hour)
        {
            double[] summen = new double[Konstanten.AnzahlMonateImJahr];
            int stunde = 0;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int ende = stunde + Functions.GetStundenImMonat(monat + 1);
                for (; stunde < ende && stunde < p_Ta_Hour.Length; stunde++)
                {
                    summen[monat] += p_Ta_Hour[stunde];
                }
            }
            return summen;
        }

        /// <summary>
        /// Verschiebt jeden Monat des Verlaufs um die Differenz zwischen vorgegebenem Monatsmittel und
        /// dem Mittel aus den Monatssummen, so dass die Monatsmittel des Ergebnisses den Vorgaben gleichen.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static double[] getTa_Hour_Korregiert(double[] p_Temperaturwerte, double[] p_Ta_Hour, double[] p_Ta_Sum)
        {
            double[] korrigiert = new double[p_Ta_Hour.Length];
            int stunde = 0;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int stundenImMonat = Functions.GetStundenImMonat(monat + 1);
                double verschiebung = p_Temperaturwerte[monat] - p_Ta_Sum[monat] / stundenImMonat;
                int ende = stunde + stundenImMonat;
                for (; stunde < ende && stunde < p_Ta_Hour.Length; stunde++)
                {
                    korrigiert[stunde] = p_Ta_Hour[stunde] + verschiebung;
                }
            }
            return korrigiert;
        }

        /// <summary>
        /// Tagesmittel aus den Monatsmitteln, linear zwischen den Monatsmitten über den Jahreswechsel
        /// hinweg interpoliert. p_Tag ist 0-basiert.
        /// </summary>
        private static double InterpoliertesTagesmittel(double[] p_Temperaturwerte, int p_Tag)
        {
            double[] monatsMitte = new double[Konstanten.AnzahlMonateImJahr];
            int ersterTag = 0;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int tageImMonat = Functions.GetTageImMonat(monat + 1);
                monatsMitte[monat] = ersterTag + tageImMonat / 2.0;
                ersterTag += tageImMonat;
            }

            double t = p_Tag + 0.5;
            for (int monat = 0; monat < Konstanten.AnzahlMonateImJahr; monat++)
            {
                int naechster = (monat + 1) % Konstanten.AnzahlMonateImJahr;
                double beginn = monatsMitte[monat];
                double ende = naechster == 0 ? monatsMitte[0] + ersterTag : monatsMitte[naechster];
                double tt = t < monatsMitte[0] ? t + ersterTag : t;
                if (tt >= beginn && tt < ende)
                {
                    double anteil = (tt - beginn) / (ende - beginn);
                    return p_Temperaturwerte[monat] + (p_Temperaturwerte[naechster] - p_Temperaturwerte[monat]) * anteil;
                }
            }
            return p_Temperaturwerte[0];
        }

        /// <summary>
        /// Stunde des Tages (im Stundenindex der Reihe) des Sonnenhöchststandes: Schwerpunkt des über
        /// das Jahr gemittelten Tagesgangs der Einstrahlung. So gehen Zeitzone und Länge ohne
        /// eigene Annahme ein.
        /// </summary>
        private static double StundeDesSonnenhoechststandes(double[] p_G_G_hor_Stuendlich, int p_AnzahlTage)
        {
            double summe = 0;
            double moment = 0;
            for (int i = 0; i < p_G_G_hor_Stuendlich.Length && i < p_AnzahlTage * Konstanten.AnzahlStundenAmTag; i++)
            {
                double g = Math.Max(p_G_G_hor_Stuendlich[i], 0);
                summe += g;
                moment += g * (i % Konstanten.AnzahlStundenAmTag);
            }
            return summe > 0 ? moment / summe : 12.0;
        }

        /// <summary>
        /// Tageslänge in Stunden aus Breite und Deklination (p_Tag 1-basiert).
        /// </summary>
        private static double Tageslaenge(double p_GeoBreite_grad, int p_Tag)
        {
            double deklination = 23.45 * Math.Sin(2.0 * Math.PI * (284 + p_Tag) / 365.0);
            double x = -Math.Tan(p_GeoBreite_grad * Math.PI / 180.0) * Math.Tan(deklination * Math.PI / 180.0);
            x = Math.Max(-1.0, Math.Min(1.0, x));
            return 2.0 * Math.Acos(x) * 180.0 / Math.PI / 15.0;
        }

        /// <summary>
        /// Abfallender Ast von p_Von (zur Zeit p_Beginn) auf p_Bis (zur Zeit p_Ende), cosinusförmig.
        /// </summary>
        private static double Abfall(double p_t, double p_Beginn, double p_Ende, double p_Von, double p_Bis)
        {
            double anteil = (p_t - p_Beginn) / (p_Ende - p_Beginn);
            anteil = Math.Max(0.0, Math.Min(1.0, anteil));
            return p_Bis + (p_Von - p_Bis) * (1.0 + Math.Cos(Math.PI * anteil)) / 2.0;
        }

        #endregion
    }
}
