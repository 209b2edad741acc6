/*
 * Splits an hourly global horizontal irradiance into diffuse, direct horizontal and direct normal
 * parts. It uses the hourly clearness index, the sun elevation and the turbidity zone.
 * Diffus_Fraction_Data holds the inputs and results of one hour, and
 * Diffus_Fraction.BerechneStuendlicheEinstrahlungsaufteilung fills one such object per call.
 */
using System;

namespace Galnelio.WetterdatenSynthese
{
    /// <summary>
    /// Holds the inputs and results of one hour. Stunde receives the hour of the year from the
    /// calculation, not the hour of the day, and Tag and Monat are not set by the code here.
    /// </summary>
    internal class Diffus_Fraction_Data
    {
        private double _G_diff_hor_global;
        private double _G_dir_hor_global;
        private double _G_dir_nor_global;
        private double _G_G_hor_global;
        private double _G_G_clear_hor_global;
        private double _kh_global;
        private SonnenStandData _Sonnenstand;
        private double _StuendlichenClearnesIndex;
        private int _Stunde;
        private int _Tag;
        private int _Monat;        

        public Diffus_Fraction_Data()
        {
            G_diff_hor_global = 0;
            G_dir_hor_global = 0;
            G_dir_nor_global = 0;
            G_G_hor_global = 0;
            G_G_clear_hor_global = 0;
            kh_global = 0;
            Sonnenstand = new SonnenStandData();
            StuendlichenClearnesIndex = 0;
            Stunde = 0;
        }

        public double G_diff_hor_global
        {
            get { return _G_diff_hor_global; }
            set { _G_diff_hor_global = value; }
        }
        
        public double G_dir_hor_global
        {
            get { return _G_dir_hor_global; }
            set { _G_dir_hor_global = value; }
        }

        public double G_dir_nor_global
        {
            get { return _G_dir_nor_global; }
            set { _G_dir_nor_global = value; }
        }

        public double G_G_hor_global
        {
            get { return _G_G_hor_global; }
            set { _G_G_hor_global = value; }
        }

        public double G_G_clear_hor_global
        {
            get { return _G_G_clear_hor_global; }
            set { _G_G_clear_hor_global = value; }
        }

        public double kh_global
        {
            get { return _kh_global; }
            set { _kh_global = value; }
        }

        public SonnenStandData Sonnenstand
        {
            get { return _Sonnenstand; }
            set { _Sonnenstand = value; }
        }

        public double StuendlichenClearnesIndex
        {
            get { return _StuendlichenClearnesIndex; }
            set { _StuendlichenClearnesIndex = value; }
        }

        public int Stunde
        {
            get { return _Stunde; }
            set { _Stunde = value; }
        }

        public int Tag
        {
            get { return _Tag; }
            set { _Tag = value; }
        }

        public int Monat
        {
            get { return _Monat; }
            set { _Monat = value; }
        }
    }

    internal static class Diffus_Fraction
    {
        public static Diffus_Fraction_Data BerechneStuendlicheEinstrahlungsaufteilung(Truebungszone p_Truebungszone, double p_StuendlichenClearnesIndex, int p_StundeImJahr, double G_G_hor_global, SonnenStandData p_SonnenStand)
        {
            double kt_ktc_raw_limit = 0;
            double _Sonnenhoeheposition = 0;
            double _DiffusAnteil = 0;
            double _Kn = 0;
            double _DF = 0;
            Diffus_Fraction_Data data = new Diffus_Fraction_Data();

            data.StuendlichenClearnesIndex = p_StuendlichenClearnesIndex;
            data.Sonnenstand = p_SonnenStand;
            data.Stunde = p_StundeImJahr;

            // With a non-positive index, the object comes back with all irradiance values left at
            // zero, including G_G_hor_global.
            if (p_StuendlichenClearnesIndex <= 0)
            {
                return data;
            }

            // Elevations above 35 degrees outside zones J to M use the first coefficient set.
            // Example: elevation 50 gives exp(-3) ≈ 0.0498, so the limit is 0.87 - 0.0279 ≈ 0.842
            // and the position is 0.15 + 0.0214 ≈ 0.171.
            if (p_SonnenStand.Sonnenhoeh > 35
                && !p_Truebungszone.Equals(Truebungszone.TruebungszoneJ)
                && !p_Truebungszone.Equals(Truebungszone.TruebungszoneK)
                && !p_Truebungszone.Equals(Truebungszone.TruebungszoneL)
                && !p_Truebungszone.Equals(Truebungszone.TruebungszoneM))
            {
                kt_ktc_raw_limit = 0.87 - 0.56 * Math.Exp(-0.06 * p_SonnenStand.Sonnenhoeh);
                _Sonnenhoeheposition = 0.15 + 0.43 * Math.Exp(-0.06 * p_SonnenStand.Sonnenhoeh);
            }
            else
            {
                // Example: at exactly 35 degrees this branch is taken, and exp(-2.1) ≈ 0.1225
                // gives a limit ≈ 0.758 and a position ≈ 0.176.
                kt_ktc_raw_limit = 0.82 - 0.51 * Math.Exp(-0.06 * p_SonnenStand.Sonnenhoeh);
                _Sonnenhoeheposition = 0.12 + 0.46 * Math.Exp(-0.06 * p_SonnenStand.Sonnenhoeh);
            }

            if (p_StuendlichenClearnesIndex <= Konstanten.k0)
            {
                _DiffusAnteil = 1;
            }
            else if (p_StuendlichenClearnesIndex <= Konstanten.a1 * kt_ktc_raw_limit)
            {
                // At index = k0 the sine argument is -0.5π, so _Kn = 0 and _DF = 1, which joins
                // continuously with the fully diffuse branch above.
                _Kn = 0.5 * (1 + Math.Sin(Konstanten.PI * ((p_StuendlichenClearnesIndex - Konstanten.k0) / (kt_ktc_raw_limit - Konstanten.k0) - 0.5)));
                _DF = 1 - (1 - _Sonnenhoeheposition) * (Konstanten.a2 * Math.Sqrt(_Kn) + 0.73 * Math.Pow(_Kn, 2));
                _DiffusAnteil = _DF;
            }
            else
            {
                // _Kn is evaluated at the threshold a1 * limit, so at that index both branches
                // give the same fraction. Above it, (1 - diffuse fraction) * index stays at a1 *
                // limit * (1 - _DF), so any further rise of the index adds only diffuse share.
                _Kn = 0.5 * (1 + Math.Sin(Konstanten.PI * ((Konstanten.a1 * kt_ktc_raw_limit - Konstanten.k0) / (kt_ktc_raw_limit - Konstanten.k0) - 0.5)));
                _DF = 1 - (1 - _Sonnenhoeheposition) * (Konstanten.a2 * Math.Sqrt(_Kn) + 0.73 * Math.Pow(_Kn, 2));
                _DiffusAnteil = 1 - Konstanten.a1 * kt_ktc_raw_limit * (1 - _DF) / p_StuendlichenClearnesIndex;
            }

            data.G_G_hor_global = G_G_hor_global;
            data.G_diff_hor_global = _DiffusAnteil * G_G_hor_global;
            data.G_dir_hor_global = (1 - _DiffusAnteil) * G_G_hor_global;
            // Dividing by the sine of the elevation converts horizontal to normal direct
            // irradiance. At 30 degrees the sine is 0.5, so the normal value is twice the
            // horizontal one.
            data.G_dir_nor_global = data.G_dir_hor_global / Math.Sin(p_SonnenStand.Sonnenhoeh * Konstanten.PI_Durch_180);

            return data;
        }
    }
}
