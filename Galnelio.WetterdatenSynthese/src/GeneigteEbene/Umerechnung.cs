/*
 * Converts horizontal direct and diffuse irradiance into irradiance on a tilted, oriented plane,
 * split into reflected, diffuse and total parts. The four public list overloads take hourly or
 * per-minute records with either a Haeufigkeiten or a Zeitschritte configuration. They read tilt,
 * orientation, height and albedo from that configuration and call perez once per time step. perez
 * derives the sky terms delta and epsilon, picks one of eight coefficient sets and hands
 * everything to the private Perez, which gets the sun's incidence angle from theta_gen and arccos.
 * The class keeps no state, so its methods can be called in any order.
 */
#region using
using System.Collections.Generic;
#endregion

namespace Galnelio.WetterdatenSynthese.GeneigteEbene
{
    internal static class Umerechnung
    {

        /// <summary>
        /// Takes sun height, sun azimuth, orientation and tilt in degrees, then horizontal direct,
        /// horizontal diffuse, height above sea level and albedo. It only prepares shared terms and
        /// coefficients; the private Perez does the tilted-plane arithmetic. This method takes
        /// direct before diffuse, while Perez takes diffuse before direct, and the final call
        /// passes them in Perez's order.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Data.Einstrahlungsdaten perez(double p_Sonnenhoeh, double p_Azimut, double p_Ausrichtung, double p_Neigung, double p_G_dir_hor_global, double p_G_diff_hor_global, double p_HoeheUeberNormalNull, double p_Albedo)
        {
            // Tilt in radians; its cosine and sine feed the sky, ground and horizon terms in
            // Perez.
            double GammaEBogenmass = p_Neigung * Konstanten.PI_Durch_180;
            double cosGammaE = System.Math.Cos(GammaEBogenmass);
            double SinGammaE = System.Math.Sin(GammaEBogenmass);
            double Solarkonstante = Konstanten.Solarkonstante;

            double Zenitwinkel = 90 - p_Sonnenhoeh;
            double ZenitwinkelBogenmass = Zenitwinkel * Konstanten.PI_Durch_180;
            // kappaZ grows with the cube of the zenith angle in radians and weights epsilon below;
            // at a sun height of 90 the zenith is 0, so kappaZ is 0.
            double kappaZ = 1.041 * System.Math.Pow(ZenitwinkelBogenmass, 3);
            double SinGammaS = System.Math.Sin(p_Sonnenhoeh * Konstanten.PI_Durch_180);

            // delta is the diffuse value over the solar constant, times an altitude factor that is
            // 1 at height 0 and shrinks with height, divided by a term that depends on sun height.
            // It is linear in diffuse irradiance, so doubling diffuse doubles delta.
            double delta = (1 - 0.0001 * p_HoeheUeberNormalNull) / (SinGammaS + 0.15 * System.Math.Pow(p_Sonnenhoeh + 3.885, -1.253)) * (p_G_diff_hor_global / Solarkonstante);
            // epsilon compares diffuse plus beam (direct over the sine of sun height) with diffuse
            // alone. With no direct irradiance the ratio is 1, so epsilon is (1 + kappaZ)/(1 +
            // kappaZ) = 1, which falls in the first band.
            double epsilon = ((p_G_diff_hor_global + p_G_dir_hor_global / SinGammaS) / p_G_diff_hor_global + kappaZ) / (1 + kappaZ);
            // Zenitwinkel * PI / 360 is half the zenith angle in radians, so this is the squared
            // sine of half the zenith. For a sun height of 30 the zenith is 60, half of it is 30,
            // and the value is 0.25. Perez uses it in the ground-reflection term.
            double SinNeunzigMinGAmmaSQua = System.Math.Pow(System.Math.Sin(Zenitwinkel * Konstanten.PI / 360), 2);

            // All six coefficients start at 0; an epsilon below 1, or NaN, matches no band below,
            // and the zeros pass through to Perez.
            double F11 = 0;
            double F12 = 0;
            double F13 = 0;
            double F21 = 0;
            double F22 = 0;
            double F23 = 0;

            // The bands join without gaps: each lower bound is exclusive and each upper bound
            // inclusive, except that the first band includes 1 and the last is open above 6.2. Any
            // epsilon of at least 1 selects exactly one set.
            if (epsilon >= 1 && epsilon <= 1.065)
            {
                F11 = -0.008;
                F12 = 0.588;
                F13 = -0.062;
                F21 = -0.06;
                F22 = 0.072;
                F23 = -0.022;
            }
            else if (epsilon > 1.065 && epsilon <= 1.23)
            {
                F11 = 0.13;
                F12 = 0.683;
                F13 = -0.151;
                F21 = -0.019;
                F22 = 0.066;
                F23 = -0.029;
            }
            else if (epsilon > 1.23 && epsilon <= 1.5)
            {
                F11 = 0.33;
                F12 = 0.487;
                F13 = -0.221;
                F21 = 0.055;
                F22 = -0.064;
                F23 = -0.026;
            }
            else if (epsilon > 1.5 && epsilon <= 1.95)
            {
                F11 = 0.568;
                F12 = 0.187;
                F13 = -0.295;
                F21 = 0.109;
                F22 = -0.152;
                F23 = -0.014;
            }
            else if (epsilon > 1.95 && epsilon <= 2.8)
            {
                F11 = 0.873;
                F12 = -0.392;
                F13 = -0.362;
                F21 = 0.226;
                F22 = -0.462;
                F23 = 0.001;
            }
            else if (epsilon > 2.8 && epsilon <= 4.5)
            {
                F11 = 1.132;
                F12 = -1.237;
                F13 = -0.412;
                F21 = 0.288;
                F22 = -0.823;
                F23 = 0.056;
            }
            else if (epsilon > 4.5 && epsilon <= 6.2)
            {
                F11 = 1.06;
                F12 = -1.6;
                F13 = -0.359;
                F21 = 0.264;
                F22 = -1.127;
                F23 = 0.131;
            }
            else if (epsilon > 6.2)
            {
                F11 = 0.678;
                F12 = -0.327;
                F13 = -0.25;
                F21 = 0.156;
                F22 = -1.377;
                F23 = 0.251;
            }

            // The arguments match Perez by position: height above sea level first, then sun
            // height, sun azimuth, tilt, orientation, diffuse, direct.
            return Perez(p_HoeheUeberNormalNull, p_Sonnenhoeh, p_Azimut, p_Neigung, p_Ausrichtung, p_G_diff_hor_global, p_G_dir_hor_global, p_Albedo, Konstanten.PI, Konstanten.PI_Durch_180, GammaEBogenmass, cosGammaE, SinGammaS, delta, F11, F12, F13, F21, F22, F23, SinNeunzigMinGAmmaSQua, SinGammaE);
        }





        /// <summary>
        /// Berechnet die perez-Werte (Strahlungsdaten in einer schiefer Ebene)
        /// aus einer Haeuffigkeitenuebergabe.
        /// </summary>
        /// <param name="p_HaeufigkeitenUebergabe">Haeufigkeitenuebergabe mit der Konfiguration.</param>
        /// <param name="p_Diffus_Fraction">Strahlungswerte, die umgerechnet werden sollen.</param>
        /// <returns>Liste mit Einstrahlungsdaten, die aus den Solga-Daten umgerechne wurden.</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
      public static System.Collections.Generic.List<Data.Einstrahlungsdaten> Perez(Interface.Haeufigkeiten.IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe, Diffus_Fraction_DataList p_Diffus_Fraction)
      {
        System.Collections.Generic.List<Data.Einstrahlungsdaten> zuSchreibendeDaten = new System.Collections.Generic.List<Data.Einstrahlungsdaten>();

        // The result has exactly one element per StundenWerte entry, in the same order, so index j
        // of the result belongs to hour j.
        int additionsKosntante = p_Diffus_Fraction.StundenWerte.Count;
        

        for (int j = 0; j < additionsKosntante; j++)
        {
          Data.Einstrahlungsdaten einstrahlung = new Data.Einstrahlungsdaten();


          // Hours without any irradiance skip the model and keep a freshly constructed
          // Einstrahlungsdaten, so the list length still matches the input.
          if ((p_Diffus_Fraction.StundenWerte[j].G_dir_hor_global + p_Diffus_Fraction.StundenWerte[j].G_diff_hor_global) > 0)
          {
            // Both horizontal components are multiplied by 1000 on the way in; only the three
            // result fields below are scaled back.
            einstrahlung = perez(p_Diffus_Fraction.StundenWerte[j].Sonnenstand.Sonnenhoeh,
                                  p_Diffus_Fraction.StundenWerte[j].Sonnenstand.Azimut,
                                  p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Ausrichtung,
                                  p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Neigung,
                                  p_Diffus_Fraction.StundenWerte[j].G_dir_hor_global * 1000,
                                  p_Diffus_Fraction.StundenWerte[j].G_diff_hor_global * 1000,
                                  p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull,
                                  p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Albedo);
            // perez rechnet in W/m² (delta); die Stundenwerte bleiben in kW/m².
            einstrahlung.RefkletiertSchiefeEbende /= 1000;
            einstrahlung.DiffusSchiefeEbende /= 1000;
            einstrahlung.GesamtSchiefeEbende /= 1000;
          }
          zuSchreibendeDaten.Add(einstrahlung);

        }

        return zuSchreibendeDaten;
      }

        /// <summary>
        /// Berechnet die perez-Werte (Strahlungsdaten in einer schiefer Ebene)
        /// aus einer Zeitschritte Uebergabe.
        /// </summary>
        /// <param name="p_ZeitschrittenUebergabe">Zeitschrittenuebergabe mit der Konfiguration.</param>
        /// <param name="p_Diffus_Fraction">Strahlungswerte, die umgerechnet werden sollen.</param>
        /// <returns>Liste mit Einstrahlungsdaten, die aus den Solga-Daten umgerechne wurden.</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static System.Collections.Generic.List<Data.Einstrahlungsdaten> Perez(Interface.Zeitschritte.IZeitschritteUebergabe p_ZeitschrittenUebergabe, Diffus_Fraction_DataList p_Diffus_Fraction)
        {
            // Same flow as the Haeufigkeiten hourly overload, except that tilt, orientation,
            // height and albedo come from ZeitschritteParameter.
            System.Collections.Generic.List<Data.Einstrahlungsdaten> zuSchreibendeDaten = new System.Collections.Generic.List<Data.Einstrahlungsdaten>();

            int additionsKosntante = p_Diffus_Fraction.StundenWerte.Count;


            for (int j = 0; j < additionsKosntante; j++)
            {
                Data.Einstrahlungsdaten einstrahlung = new Data.Einstrahlungsdaten();


                if ((p_Diffus_Fraction.StundenWerte[j].G_dir_hor_global + p_Diffus_Fraction.StundenWerte[j].G_diff_hor_global) > 0)
                {
                    einstrahlung = perez(p_Diffus_Fraction.StundenWerte[j].Sonnenstand.Sonnenhoeh,
                                          p_Diffus_Fraction.StundenWerte[j].Sonnenstand.Azimut,
                                          p_ZeitschrittenUebergabe.ZeitschritteParameter.Ausrichtung,
                                          p_ZeitschrittenUebergabe.ZeitschritteParameter.Neigung,
                                          p_Diffus_Fraction.StundenWerte[j].G_dir_hor_global * 1000,
                                          p_Diffus_Fraction.StundenWerte[j].G_diff_hor_global * 1000,
                                          p_ZeitschrittenUebergabe.ZeitschritteParameter.HoeheUeberNormalNull,
                                          p_ZeitschrittenUebergabe.ZeitschritteParameter.Albedo);
                    // perez rechnet in W/m² (delta); die Stundenwerte bleiben in kW/m².
                    einstrahlung.RefkletiertSchiefeEbende /= 1000;
                    einstrahlung.DiffusSchiefeEbende /= 1000;
                    einstrahlung.GesamtSchiefeEbende /= 1000;
                }
                zuSchreibendeDaten.Add(einstrahlung);

            }

            return zuSchreibendeDaten;
        }

        /// <summary>
        /// Builds the three results. The beam on the plane comes from horizontal direct and the
        /// incidence angle, the sky diffuse from horizontal diffuse and the coefficients, and the
        /// ground reflection from global horizontal and albedo. p_gamma_S and p_alpha_S are sun
        /// height and azimuth, p_gamma_E and p_alpha_E tilt and orientation, all in degrees.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static Data.Einstrahlungsdaten Perez(double p_zh, double p_gamma_S, double p_alpha_S,
                                              double p_gamma_E, double p_alpha_E,
                                              double p_G_diff_hor, double p_G_dir_hor,
                                              double p_AlbedoFaktor, double PI,
                                              double PIDurchHundertAchtzig, double GammaEBogenmass,
                                              double cosGammaE, double SinGammaS, double delta,
                                              double F11, double F12, double F13, double F21,
                                              double F22, double F23, double SinNeunzigMinGAmmaSQua,
                                              double SinGammaE)
        {

          Data.Einstrahlungsdaten Strahlungsdaten = new Data.Einstrahlungsdaten();

            // theta is the angle between the sun direction and the plane normal, in radians;
            // theta_gen takes its inputs by ref but does not change them.
            double theta = theta_gen(ref p_gamma_S, ref p_alpha_S, ref p_gamma_E, ref p_alpha_E);
            double ZenithalSun = 90 - p_gamma_S;
            // Zenith in radians, the third term of both coefficient sums.
            double SunZenithalFormula = ZenithalSun * PIDurchHundertAchtzig;
            double thetah = System.Math.Cos(theta);

            double GBTiltH = 0;

            if (SinGammaS != 0)
            {
                // The beam on the plane is horizontal direct times cos(theta)/sin(sun height). At
                // a sine of exactly 0 the division is skipped and the beam stays 0.
                GBTiltH = p_G_dir_hor * thetah / SinGammaS;
            }


            // Below 5 degrees of sun height the beam fades out linearly: at 2.5 degrees it is
            // halved, at 0 it is 0.
            if (p_gamma_S < 5)
            {

                GBTiltH = GBTiltH * p_gamma_S / 5;

            }


            // This floor is set only after the beam is computed, so it limits thetah / SinGammaS
            // in the diffuse term to about 11.5 but leaves the beam alone.
            if (SinGammaS < 0.087)
            {
                SinGammaS = 0.087;
            }

            // A sun behind the plane gives a negative cos(theta) and so a negative beam, which
            // becomes 0 here.
            if (GBTiltH < 0)
            {
                GBTiltH = 0;
            }

            // Faktor_1 is floored at 0, while Faktor_2 may stay negative. Example: with F11 0.13,
            // F12 0.683, F13 -0.151, delta 0.2 and a zenith of 1 rad, Faktor_1 = 0.13 + 0.1366 -
            // 0.151 = 0.1156.
            double Faktor_1 = System.Math.Max(0, F11 + F12 * delta + F13 * SunZenithalFormula);
            double Faktor_2 = F21 + F22 * delta + F23 * SunZenithalFormula;

            // thetah is clamped only here, after it fed the beam, so the circumsolar diffuse term
            // cannot go negative.
            if (thetah < 0)
            {
                thetah = 0;
            }

            // Absolute cosine of the azimuth difference: a sun in line with the orientation, in
            // front or behind, gives 1, and a sun at 90 degrees to it gives 0.
            double azimutFaktor = System.Math.Cos((p_alpha_S - p_alpha_E) * PIDurchHundertAchtzig);
            if (azimutFaktor < 0)
            {

                azimutFaktor = azimutFaktor * -1;
            }

            // Ground reflection is global horizontal times albedo times 0.5*(1 - cos tilt), times
            // (1 + sin² of half the zenith), times the azimuth factor. A horizontal plane has
            // cosGammaE = 1 and gets 0. A vertical plane with global 500, albedo 0.2, zenith 60
            // and the sun in line gets 500*0.2*0.5*1.25*1 = 62.5.
            double Opa = (p_G_dir_hor + p_G_diff_hor) * p_AlbedoFaktor * 0.5 * (1 - cosGammaE) * (1 + SinNeunzigMinGAmmaSQua) * azimutFaktor;

            // Sky diffuse is horizontal diffuse times the sum of three parts. They are an
            // isotropic part weighted by (1 + cos tilt)/2 and (1 - Faktor_1), a circumsolar part
            // thetah / SinGammaS * Faktor_1, and a horizon part Faktor_2 * sin tilt.
            double G_diff_schiefe_Ebende = p_G_diff_hor * (0.5 * (1 + cosGammaE) * (1 - Faktor_1) + thetah / SinGammaS * Faktor_1 + Faktor_2 * SinGammaE);


            // Diffuse and reflected are floored at 0 separately, so the total is never below the
            // beam.
            if (G_diff_schiefe_Ebende < 0)
            {
                G_diff_schiefe_Ebende = 0;
            }


            if (Opa < 0)
            {

                Opa = 0;
            }

        Strahlungsdaten.RefkletiertSchiefeEbende = Opa;
        Strahlungsdaten.DiffusSchiefeEbende = G_diff_schiefe_Ebende;
        // The total is beam plus reflected plus diffuse; the beam has no field of its own.
        Strahlungsdaten.GesamtSchiefeEbende = GBTiltH + Opa + G_diff_schiefe_Ebende;

        return Strahlungsdaten;
      }

        
        /// <summary>
        /// cos(theta) = -cos(h)·sin(tilt)·cos(azimuth difference) + sin(h)·cos(tilt), with degree
        /// inputs converted here. For a horizontal plane the first term drops out and cos(theta) =
        /// sin(h). At h = 30 that is 0.5, and arccos gives π/3, the zenith angle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static double theta_gen(ref double gamma_S, ref double alpha_S, ref double gamma_E, ref double alpha_E)
        {
            double gamma_S_BOGEN = gamma_S * Konstanten.PI_Durch_180;
            double gamma_E_BOGEN = gamma_E * Konstanten.PI_Durch_180;

            return arccos(-System.Math.Cos(gamma_S_BOGEN) * System.Math.Sin(gamma_E_BOGEN) * System.Math.Cos((alpha_S * Konstanten.PI_Durch_180) - (alpha_E * Konstanten.PI_Durch_180)) + System.Math.Sin(gamma_S_BOGEN) * System.Math.Cos(gamma_E_BOGEN));

        }

        /// <summary>
        /// Berechnet die perez-Werte (Strahlungsdaten in einer schiefer Ebene)
        /// aus einer Haeuffigkeitenuebergabe.
        /// </summary>
        /// <param name="p_HaeufigkeitenUebergabe">Haeufigkeitenuebergabe mit der Konfiguration.</param>
        /// <param name="p_StuendlicheMinuten_Data">Strahlungswerte, die umgerechnet werden sollen.</param>
        /// <returns>Liste mit Einstrahlungsdaten, die aus den Solga-Daten umgerechne wurden.</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static System.Collections.Generic.List<Data.Einstrahlungsdaten> Perez(Interface.Haeufigkeiten.IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe, 
                                                                                      List<Minuten_Strahlungssynthese.StuendlicheMinuten_Data> p_StuendlicheMinuten_Data)
        {
            // Flattens the input: one element per sonnenstand slot of every hourly item, in order,
            // so the result length is the sum of all sonnenstand lengths. G_G_dir_hor_minute and
            // G_G_diff_hor_minute must be at least as long as sonnenstand, or indexing throws.
            System.Collections.Generic.List<Data.Einstrahlungsdaten> al_berechneteDaten = new System.Collections.Generic.List<Data.Einstrahlungsdaten>();

            Data.Einstrahlungsdaten einstrahlung;
            foreach (Minuten_Strahlungssynthese.StuendlicheMinuten_Data daten in p_StuendlicheMinuten_Data)
            {


                // Minute irradiance goes to perez unchanged, without the *1000 and /1000 scaling
                // of the hourly overloads.
                for (int count = 0; count < daten.sonnenstand.GetLength(0); count++)
                {

                    double p_Sonnenhoeh = 0;
                    double p_Azimut = 0;


                    // A null sun position leaves height and azimuth at 0, which sends the step
                    // into the zero branch below.
                    if (daten.sonnenstand[count] != null)
                    {

                        p_Sonnenhoeh = daten.sonnenstand[count].Sonnenhoeh;
                        p_Azimut = daten.sonnenstand[count].Azimut;
                    }

                    einstrahlung = new Data.Einstrahlungsdaten();
                    // The step is zeroed only when both height and azimuth are at most 0; a
                    // negative height with a positive azimuth still goes through perez, and
                    // irradiance is not checked here.
                    if (p_Sonnenhoeh <= 0 && p_Azimut <= 0)
                    {
                        einstrahlung.RefkletiertSchiefeEbende = 0;
                        einstrahlung.DiffusSchiefeEbende = 0;
                        einstrahlung.GesamtSchiefeEbende = 0;
                    }
                    else
                    {

                        einstrahlung = perez(p_Sonnenhoeh,
                                             p_Azimut,
                                             p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Ausrichtung,
                                             p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Neigung,

                                             daten.G_G_dir_hor_minute[count],
                                             daten.G_G_diff_hor_minute[count],

                                             p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.HoeheUeberNormalNull,
                                             p_HaeufigkeitenUebergabe.HaeufigkeitenParameter.Albedo);
                    }

                    al_berechneteDaten.Add(einstrahlung);
                }
            }

            return al_berechneteDaten;
        }


        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static System.Collections.Generic.List<Data.Einstrahlungsdaten> Perez(Interface.Zeitschritte.IZeitschritteUebergabe p_ZeitschrittenUebergabe,
                                                                                      List<Minuten_Strahlungssynthese.StuendlicheMinuten_Data> p_StuendlicheMinuten_Data)
        {
            System.Collections.Generic.List<Data.Einstrahlungsdaten> al_berechneteDaten = new System.Collections.Generic.List<Data.Einstrahlungsdaten>();

            Data.Einstrahlungsdaten einstrahlung;
            foreach (Minuten_Strahlungssynthese.StuendlicheMinuten_Data daten in p_StuendlicheMinuten_Data)
            {


                for (int count = 0; count < daten.sonnenstand.GetLength(0); count++)
                {



                    einstrahlung = new Data.Einstrahlungsdaten();
                    // A step is computed only when its sun position exists and direct plus diffuse
                    // is positive; otherwise it keeps a freshly constructed Einstrahlungsdaten.
                    // The null test comes first, so Sonnenhoeh is never read from a null slot.
                    if (daten.sonnenstand[count] != null
                        && (daten.G_G_dir_hor_minute[count] + daten.G_G_diff_hor_minute[count]) > 0)
                    {

                        einstrahlung = perez(daten.sonnenstand[count].Sonnenhoeh,
                                             daten.sonnenstand[count].Azimut,
                                             p_ZeitschrittenUebergabe.ZeitschritteParameter.Ausrichtung,
                                             p_ZeitschrittenUebergabe.ZeitschritteParameter.Neigung,

                                             daten.G_G_dir_hor_minute[count],
                                             daten.G_G_diff_hor_minute[count],

                                             p_ZeitschrittenUebergabe.ZeitschritteParameter.HoeheUeberNormalNull,
                                             p_ZeitschrittenUebergabe.ZeitschritteParameter.Albedo);
                    }

                    al_berechneteDaten.Add(einstrahlung);
                }
            }

            return al_berechneteDaten;
        }


        /// <summary>
        /// Berechnet den Arkuskosinus eines auf fuenf Stellen gerundeten Wertes.
        /// </summary>
        /// <param name="X">Kosinuswert.</param>
        /// <returns>Winkel im Bogenmass.</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double arccos(double X)
        {
            double a = 0;
            // Rounding to five decimals sends values that drift just past ±1, such as 1.000001, to
            // the clamps below instead of to a negative Sqrt argument.
            X = System.Math.Round(X, 5);
            if (X >= 1)
            {
                a = 0;
            }
            else if (X <= -1)
            {
                a = System.Math.PI;
            }
            else
            {
                // atan(-X/sqrt(1-X²)) + 2·atan(1) equals π/2 - asin(X), which is acos(X). For X =
                // 0.5, atan(-0.5774) is -π/6, and adding π/2 gives π/3.
                a = System.Math.Atan(-X / System.Math.Sqrt(-X * X + 1)) + 2 * System.Math.Atan(1);
            }
            return a;

        }
    }
}
