/*
 * Tests that run WetterdatenSyntheseService through IWetterdatenSyntheseService. Each test builds
 * an input with one fixed site from Fuelle, injects a result object through Service, calls one
 * calculation and then reads what the service wrote into that object. The checks cover several
 * things: yearly, monthly and minute irradiation sums against the given monthly sums; the
 * histogram against an hourly series from a second run; the monthly temperature means; the failure
 * without Inject; and a few helpers that are called directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Galnelio.WetterdatenSynthese;
using Galnelio.WetterdatenSynthese.ClearnessIndex;
using Galnelio.WetterdatenSynthese.Data.Haeufigkeiten;
using Galnelio.WetterdatenSynthese.Data.Zeitschritte;
using Galnelio.WetterdatenSynthese.enums;
using Galnelio.WetterdatenSynthese.exception;
using Galnelio.WetterdatenSynthese.GeneigteEbene;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;
using Xunit;

// The synthesis seeds one shared static generator (Functions.Rnd): runs must not overlap.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galnelio.WetterdatenSynthese.Tests
{
    /// <summary>
    /// Every test shares the two static arrays below. The tests run one after another because of
    /// the assembly attribute, since several of them touch the shared generator.
    /// </summary>
    public class WetterdatenSyntheseServiceTests
    {
        // A mid-European site: monthly horizontal irradiation in kWh/m² and mean temperatures in °C.
        private static readonly double[] Einstrahlung = { 20, 35, 70, 110, 140, 150, 150, 125, 85, 50, 25, 15 };
        /// <summary>
        /// The temperature test expects each month of the synthesized hourly series to reproduce
        /// these means to six decimals.
        /// </summary>
        private static readonly double[] Temperatur = { 0.5, 1.5, 5, 9, 13.5, 16.5, 18.5, 18, 14.5, 10, 5, 2 };

        /// <summary>
        /// Fills either kind of input (time series or histogram) with the same site, so the
        /// histogram and series runs in one test are comparable. Cloning gives each input its own
        /// arrays, so nothing done to them reaches the static ones.
        /// </summary>
        private static void Fuelle(IRohdaten p_Rohdaten, IParameter p_Parameter, double p_Neigung, double p_Ausrichtung)
        {
            p_Rohdaten.Breitengrad = 50;
            p_Rohdaten.Laengengrad = 8;
            p_Rohdaten.Einstrahlungsdaten = (double[])Einstrahlung.Clone();
            p_Rohdaten.Temperaturwerte = (double[])Temperatur.Clone();
            p_Parameter.Neigung = p_Neigung;
            p_Parameter.Ausrichtung = p_Ausrichtung;
            p_Parameter.Zeitzone = 1;
            p_Parameter.HoeheUeberNormalNull = 100;
            // Zone 3 picks the factor 1.0 from TemperatureSynthesis.TagesgangFaktorZone, so the
            // daily swing is not scaled.
            p_Parameter.Temperaturzone = 3;
            p_Parameter.Truebungszone = new Truebungszone(5);
            p_Parameter.Albedo = 0.2;
            // A fixed seed for every input. The histogram test compares two separate service runs
            // bin by bin and expects them to draw the same series.
            p_Parameter.Zufallszahleninitialisierung = 1;
        }

        /// <summary>
        /// Returns a new input on each call, so a test may change it, as the polar case does,
        /// without affecting other calls.
        /// </summary>
        private static ZeitschritteUebergabe Zeitschritte(double p_Neigung, double p_Ausrichtung)
        {
            ZeitschritteUebergabe uebergabe = new ZeitschritteUebergabe();
            Fuelle(uebergabe.Rohdaten, uebergabe.ZeitschritteParameter, p_Neigung, p_Ausrichtung);
            return uebergabe;
        }

        /// <summary>
        /// Keep a reference to p_Rueckgabe: the service writes its results there, and the tests
        /// read them back from it.
        /// </summary>
        private static IWetterdatenSyntheseService Service(IRueckgabe p_Rueckgabe)
        {
            IWetterdatenSyntheseService service = new WetterdatenSyntheseService();
            service.Inject(p_Rueckgabe);
            return service;
        }

        [Fact]
        public void StundenJahr_TrifftMonatssummen_SuedGeneigtBringtMehr()
        {
            ZeitschritteRueckgabe rueckgabe = new ZeitschritteRueckgabe();
            IWetterdatenSyntheseService service = Service(rueckgabe);

            // The input sums to 975 kWh/m², so a flat surface must give between 945.75 and 994.5.
            double flach = service.GetJahresSummeEinstrahlung(Zeitschritte(0, 180), EinstrahlungsdatenDarstellung.Zeitschritte);
            Assert.Equal(8760, rueckgabe.GesamtSchiefeEbende.Length);
            Assert.InRange(flach, 0.97 * Einstrahlung.Sum(), 1.02 * Einstrahlung.Sum());
            // Wh/m² per hour -> kWh/m² per month.
            double[] monate = service.VerteileJahresStundenZeitschritteAufMonate(rueckgabe.GesamtSchiefeEbende);
            for (int m = 0; m < 12; m++)
            {
                // The tolerance is 93 % to 105 % per month. For January's 20 kWh/m² that is 18.6
                // to 21.0.
                Assert.InRange(monate[m] / 1000, 0.93 * Einstrahlung[m], 1.05 * Einstrahlung[m]);
            }

            double sued = service.GetJahresSummeEinstrahlung(Zeitschritte(30, 180), EinstrahlungsdatenDarstellung.Zeitschritte);
            double nord = service.GetJahresSummeEinstrahlung(Zeitschritte(30, 0), EinstrahlungsdatenDarstellung.Zeitschritte);
            // Tilting 30° toward azimuth 180 must add more than 5 %, and toward azimuth 0 it must
            // lose.
            Assert.True(sued > 1.05 * flach, sued + " <= " + flach);
            Assert.True(nord < flach, nord + " >= " + flach);

            // A site in the far north with no sun in December and January: the year ends and keeps its sum.
            ZeitschritteUebergabe polar = Zeitschritte(0, 180);
            polar.Rohdaten.Breitengrad = 70;
            // These months sum to 716 kWh/m², so the accepted year is 694.52 to 730.32.
            double[] polarMonate = { 0, 5, 30, 80, 130, 160, 150, 100, 45, 15, 1, 0 };
            polar.Rohdaten.Einstrahlungsdaten = (double[])polarMonate.Clone();
            // Running on a task with a 60 s wait turns an endless loop into a failed assertion
            // instead of a hung test run. Result is only read once Wait has returned true.
            var jahr = System.Threading.Tasks.Task.Run(() => service.GetJahresSummeEinstrahlung(polar, EinstrahlungsdatenDarstellung.Zeitschritte));
            Assert.True(jahr.Wait(TimeSpan.FromSeconds(60)), "no end");
            Assert.InRange(jahr.Result, 0.97 * polarMonate.Sum(), 1.02 * polarMonate.Sum());
        }

        [Fact]
        public void Haeufigkeiten_StimmenMitDerReiheUeberein_AuchImUeberlauf()
        {
            HaeufigkeitenUebergabe haeufigkeitenUebergabe = new HaeufigkeitenUebergabe();
            Fuelle(haeufigkeitenUebergabe.Rohdaten, haeufigkeitenUebergabe.HaeufigkeitenParameter, 30, 180);
            // Far below the year's peak, so the last bin must collect every brighter hour.
            const int maximum = 600;
            haeufigkeitenUebergabe.HaeufigkeitenParameter.MaximaleEinstrahlung = maximum;
            HaeufigkeitenRueckgabe haeufigkeiten = new HaeufigkeitenRueckgabe();
            Service(haeufigkeiten).CalcEinstrahlung(haeufigkeitenUebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Haeufigkeit);

            ZeitschritteRueckgabe reihe = new ZeitschritteRueckgabe();
            Service(reihe).CalcEinstrahlung(Zeitschritte(30, 180), EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);

            int[] erwartet = new int[maximum];
            double[] temperatur = new double[maximum];
            for (int h = 0; h < 8760; h++)
            {
                double wert = reihe.GesamtSchiefeEbende[h];
                // A fraction of at most one half rounds down: 12.5 goes to bin 12, while 12.51
                // goes to 13. The service is expected to bin the same way.
                int bin = wert - Math.Floor(wert) <= 0.5 ? (int)Math.Floor(wert) : (int)Math.Floor(wert) + 1;
                // Every value of 599.5 or more lands in bin 599, which is the overflow being
                // tested.
                bin = Math.Min(bin, maximum - 1);
                erwartet[bin]++;
                temperatur[bin] += reihe.Temperatur[h];
            }
            // Proves that the overflow case was actually reached, so the equality below tests it.
            Assert.True(erwartet[maximum - 1] > 100);
            Assert.Equal(erwartet, haeufigkeiten.Einstrahlungshaeufigkeit);
            for (int bin = 0; bin < maximum; bin++)
            {
                if (erwartet[bin] > 0)
                {
                    // Bins with no hours are skipped, because 0/0 would give NaN on this side.
                    // Means must agree to six decimals.
                    Assert.Equal(temperatur[bin] / erwartet[bin], haeufigkeiten.Temperatur[bin], 6);
                }
            }
        }

        [Fact]
        public void MinutenReihe_HatJedeMinuteUndDieJahressumme()
        {
            ZeitschritteRueckgabe rueckgabe = new ZeitschritteRueckgabe();
            Service(rueckgabe).CalcEinstrahlung(Zeitschritte(0, 180), EinstrahlungsdatenAufloesung.Minuten, EinstrahlungsdatenDarstellung.Zeitschritte);

            // 365 days × 24 h × 60 min = 525600, so there is no leap day.
            Assert.Equal(525600, rueckgabe.GesamtSchiefeEbende.Length);
            Assert.Equal(525600, rueckgabe.Temperatur.Length);
            Assert.True(rueckgabe.GesamtSchiefeEbende.All(w => w >= 0 && !double.IsNaN(w)));
            // W/m² per minute -> kWh/m² per year.
            double jahr = rueckgabe.GesamtSchiefeEbende.Sum() / 60 / 1000;
            Assert.InRange(jahr, 0.9 * Einstrahlung.Sum(), 1.1 * Einstrahlung.Sum());
        }

        [Fact]
        public void Temperaturstatistik_UndMonatsmittelDerReihe()
        {
            ZeitschritteRueckgabe rueckgabe = new ZeitschritteRueckgabe();
            IWetterdatenSyntheseService service = Service(rueckgabe);
            ZeitschritteUebergabe uebergabe = Zeitschritte(30, 180);

            double max = service.TaeglicheMaxDurchschnittsTemperatur(uebergabe);
            double min = service.TaeglicheMinDurchschnittsTemperatur(uebergabe);
            double mittel = service.TaeglicheDurchschnittsTemperatur(uebergabe);
            // The yearly mean must fall within the monthly inputs, 0.5 to 18.5 °C.
            Assert.InRange(mittel, Temperatur.Min(), Temperatur.Max());
            Assert.True(max > mittel && mittel > min, min + " / " + mittel + " / " + max);

            // The hourly series keeps each month's given mean.
            double[] monate = service.VerteileJahresStundenZeitschritteAufMonate(rueckgabe.Temperatur);
            int[] tage = { 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31 };
            for (int m = 0; m < 12; m++)
            {
                // January needs 744 hours to average exactly 0.5 °C, the same rule
                // TemperatureSynthesis.getTa_Hour_Korregiert enforces by shifting each month.
                Assert.Equal(Temperatur[m], monate[m] / (tage[m] * 24), 6);
            }
        }

        [Fact]
        public void OhneInject_WirftInjectionNotSet()
        {
            // Without Inject the service has nowhere to write, and the call must throw instead of
            // computing.
            IWetterdatenSyntheseService service = new WetterdatenSyntheseService();
            Assert.Throws<InjectionNotSetWetterdatenSyntheseServiceException>(
                () => service.GetJahresSummeEinstrahlung(Zeitschritte(0, 180), EinstrahlungsdatenDarstellung.Zeitschritte));
        }

        [Fact]
        public void IndexSortierung_LiefertAufsteigendeReihenfolge()
        {
            Random zufall = new Random(7);
            for (int lauf = 0; lauf < 20; lauf++)
            {
                // Seed 7 makes the 20 random arrays of 60 values repeatable.
                double[] reihe = Enumerable.Range(0, 60).Select(i => zufall.NextDouble()).ToArray();
                int[] index = Functions.getIndexArr(reihe);
                // The index must be a permutation of 0 to 59: no position lost or repeated.
                Assert.Equal(Enumerable.Range(0, 60), index.OrderBy(i => i));
                for (int i = 1; i < 60; i++)
                {
                    // Equal neighbours are allowed, so only non-decreasing order is required.
                    Assert.True(reihe[index[i - 1]] <= reihe[index[i]]);
                }
            }
        }

        [Fact]
        public void StuendlicheClearnessIndizes_BleibenUnterDerKlarhimmelsgrenze()
        {
            // Seeds the shared generator directly, because this test calls the clearness index
            // code without the service.
            Functions.Rnd = new Random(1);
            Truebungszone zone = new Truebungszone(5);
            // Every 14th day from 1 to 351, which is 26 days.
            for (int tag = 1; tag <= 365; tag += 14)
            {
                ClearnessIndex_Stuendlich_Data daten = ClearnessIndexStuendlich.BerechneTaeglich_ClearnessIndex_Stuendlich(50, 8, 1, tag, 100, zone, null, 0.7);
                for (int h = 0; h < 24; h++)
                {
                    // The clear-sky model takes the extraterrestrial value in W/m².
                    double grenze = Clear_Sky.Clear_Sky_Stuendlich(zone, null, 100, daten.SonnenStand[h].Sonnenhoeh, tag,
                        daten.ExtraTerrestrischeHorizontalStahlung[h] * 1000).kh_max_global_Unkorregiert;
                    // The 1e-9 margin lets pure rounding pass.
                    Assert.True(daten.kh_global[h] <= grenze + 1e-9, "Tag " + tag + " Stunde " + h + ": " + daten.kh_global[h] + " > " + grenze);
                }
            }
        }

        [Fact]
        public void Perez_StundenwerteInKWGebenDasselbeWieInW()
        {
            // One sunlit hour in kW/m², as the hourly chain delivers it.
            Diffus_Fraction_Data stunde = new Diffus_Fraction_Data();
            stunde.Sonnenstand = new SonnenStandData { Sonnenhoeh = 40, Azimut = 20 };
            // Both irradiances are in kW/m²; the comparison below passes them as 300 and 250.
            stunde.G_dir_hor_global = 0.30;
            stunde.G_diff_hor_global = 0.25;
            Diffus_Fraction_DataList liste = new Diffus_Fraction_DataList();
            liste.StundenWerte.Add(stunde);
            ZeitschritteUebergabe uebergabe = Zeitschritte(30, 180);

            double kW = Umerechnung.Perez(uebergabe, liste)[0].GesamtSchiefeEbende;
            // The same angles and site values as the input from Zeitschritte(30, 180), with the
            // irradiances in W/m².
            double W = Umerechnung.perez(40, 20, 180, 30, 300, 250, 100, 0.2).GesamtSchiefeEbende;
            // Agreement to nine decimals after dividing by 1000 shows that Perez treats kW input
            // proportionally.
            Assert.Equal(W / 1000, kW, 9);
        }
    }
}
