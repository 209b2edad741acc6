/*
 * Computes clear-sky solar irradiance from a turbidity value, the solar elevation and the site
 * height. LinkeTruebung gives the turbidity, from a Fourier series or from a zone formula.
 * Clear_Sky_Stuendlich turns one hour's elevation into direct-normal, diffuse and global
 * horizontal values and a clear-sky index. Clear_Sky_Taeglich calls it for each hour of a day and
 * sums the results into a daily total and index.
 */
using System;
using System.Runtime.CompilerServices;
using Galnelio.WetterdatenSynthese.Data;

namespace Galnelio.WetterdatenSynthese
{
	internal static class Clear_Sky
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double LinkeTruebung(FourierKoeffizienten p_TruebungFourier, int p_Tag, Truebungszone p_Truebungszone, double p_HoeheNN)
		{
			// Maps the day number to an angle for the annual cosine/sine terms; the Fourier branch
			// also uses twice this angle.
			double tagesWinkel = 0.01721420632103996 * p_Tag;
			// The Fourier series is used only when the object exists and all five coefficients
			// have values; one missing coefficient sends the call to the zone formula.
			if (p_TruebungFourier != null
				&& p_TruebungFourier.A0.HasValue
				&& p_TruebungFourier.A1.HasValue
				&& p_TruebungFourier.A2.HasValue
				&& p_TruebungFourier.B1.HasValue
				&& p_TruebungFourier.B2.HasValue)
			{
				double doppelterWinkel = 2.0 * tagesWinkel;
				return p_TruebungFourier.A0.Value
					+ p_TruebungFourier.A1.Value * Math.Cos(tagesWinkel)
					+ p_TruebungFourier.B1.Value * Math.Sin(tagesWinkel)
					+ p_TruebungFourier.A2.Value * Math.Cos(doppelterWinkel)
					+ p_TruebungFourier.B2.Value * Math.Sin(doppelterWinkel);
			}
			// Zone fallback: a mean plus an annual harmonic, minus 0.65 per 1000 m of height, so a
			// site at 500 m gets 0.325 less turbidity. Only this branch uses p_HoeheNN.
			return p_Truebungszone.T0
				+ p_Truebungszone.u * Math.Cos(tagesWinkel)
				+ p_Truebungszone.v * Math.Sin(tagesWinkel)
				- 0.65 * p_HoeheNN / 1000.0;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static Clear_Sky_Stuendlich_Data Clear_Sky_Stuendlich(Truebungszone p_Truebungszone, FourierKoeffizienten p_TruebungFourier, double p_HoeheNN, double p_SonnenHoehe, int p_Tag, double Extraterrestrische_Stuendliche_Horizontale_globalstrahlung)
		{
			double luftmasse = 0.0;
			double linkeTruebung = 0.0;
			double kh = 0.0;
			double rayleighDicke = 0.0;
			double direktNormal = 0.0;
			double diffus = 0.0;
			double global = 0.0;
			// p_SonnenHoehe is in degrees: the sine calls need radians, while the air-mass formula
			// uses the degree value directly.
			double sonnenHoeheRad = p_SonnenHoehe * Konstanten.PI_Durch_180;
			Clear_Sky_Stuendlich_Data result = new Clear_Sky_Stuendlich_Data();

			// Below 0.5° the sun counts as down: kh is 0, direct stays 0, E_G_clear_hor keeps its
			// default 0, and only G_G_clear_hor_global receives the extraterrestrial input.
			if (p_SonnenHoehe > 0.5)
			{
				// Relative air mass, shortened by height: at 1000 m the numerator is 0.9, and with
				// the sun at zenith the denominator is about 1, giving about 0.9.
				luftmasse = (1.0 - 0.0001 * p_HoeheNN) / (Math.Sin(sonnenHoeheRad) + 0.15 * Math.Pow(p_SonnenHoehe + 3.885, -1.253));
				linkeTruebung = LinkeTruebung(p_TruebungFourier, p_Tag, p_Truebungszone, p_HoeheNN);
				// Rayleigh thickness uses a quartic polynomial up to air mass 20 and a linear form
				// above it.
				if (luftmasse <= 20.0)
				{
					rayleighDicke = 1.0 / (6.6296 + 1.7513 * luftmasse - 0.1202 * Math.Pow(luftmasse, 2.0) + 0.0065 * Math.Pow(luftmasse, 3.0) - 0.00013 * Math.Pow(luftmasse, 4.0));
				}
				else
				{
					rayleighDicke = 1.0 / (10.4 + 0.718 * luftmasse);
				}
				// Both direct and diffuse scale the solar constant by a ±3.3 % annual term; direct
				// then decays exponentially with turbidity × Rayleigh thickness × air mass.
				direktNormal = Konstanten.Solarkonstante * (1.0 + 0.033 * Math.Cos((2 * Konstanten.PI / Konstanten.AnzahlTageImJahr) * p_Tag)) * Math.Exp(-0.8662 * linkeTruebung * rayleighDicke * luftmasse);
				diffus = Konstanten.Solarkonstante * (1.0 + 0.033 * Math.Cos((2 * Konstanten.PI / Konstanten.AnzahlTageImJahr) * p_Tag))
					* (0.0065 + (-0.045 + 0.0646 * linkeTruebung) * Math.Sin(sonnenHoeheRad) + (0.014 - 0.0327 * linkeTruebung) * Math.Pow(Math.Sin(sonnenHoeheRad), 2.0));
				// Global horizontal is the direct beam projected by sin(elevation), plus diffuse.
				global = direktNormal * Math.Sin(sonnenHoeheRad) + diffus;
				// The index is global over the extraterrestrial input, times
				// MaximalerStuendlicherClearSkyIndex; Clear_Sky_Taeglich passes
				// BerechneStundenwert × 1000 as that input.
				kh = Konstanten.MaximalerStuendlicherClearSkyIndex * global / Extraterrestrische_Stuendliche_Horizontale_globalstrahlung;
				result.E_G_clear_hor = global;
				// The 0.9 cap applies only between 0.5° and 1° elevation; above 1° the index is
				// not capped.
				if (kh > 0.9 & p_SonnenHoehe < 1.0)
				{
					kh = 0.9;
				}
			}
			else
			{
				kh = 0.0;
				global = Extraterrestrische_Stuendliche_Horizontale_globalstrahlung;
			}

			result.kh_max_global_Unkorregiert = kh;
			result.G_G_clear_hor_global = global;
			result.G_dir_clear_nor_global = direktNormal;
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static Clear_Sky_Taeglich_Data Clear_Sky_Taeglich(Truebungszone p_Truebungszone, FourierKoeffizienten p_TruebungFourier, double p_HoeheNN, double p_GeoBreite_grad, double p_GeoLaenge_grad, double p_Zeitzone, int p_Tag)
		{
			double summe = 0.0;
			double tagesWert = extraterrestrischen_Horizontalstrahlung.BerechneTagesWert(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag);
			Clear_Sky_Taeglich_Data result = new Clear_Sky_Taeglich_Data();

			// Visits hours 1 through AnzahlStundenAmTag − 1, so hour 0 is not evaluated. Hours
			// with the sun below 0.5° add 0.
			for (int stunde = 1; stunde < Konstanten.AnzahlStundenAmTag; stunde++)
			{
				double sonnenHoehe = SonnenStand.Berechnung(p_GeoBreite_grad, p_GeoLaenge_grad, p_Zeitzone, p_Tag, stunde).Sonnenhoeh;
				Clear_Sky_Stuendlich_Data stundenDaten = Clear_Sky_Stuendlich(p_Truebungszone, p_TruebungFourier, p_HoeheNN, sonnenHoehe, p_Tag, extraterrestrischen_Horizontalstrahlung.BerechneStundenwert(sonnenHoehe, p_Tag) * 1000.0);
				summe += stundenDaten.E_G_clear_hor;
			}

			// Daily index: the hourly sum over 1000 × the daily extraterrestrial value, times
			// MaximalerTaeglicherClearSkyIndex. The stored total is the same sum divided by 1000.
			result.kd_max_global = Konstanten.MaximalerTaeglicherClearSkyIndex * summe / (1000.0 * tagesWert);
			result.E_G_clear_hor_day_global = summe / 1000.0;
			return result;
		}
	}

	/// <summary>
	/// Hourly result holder. Above 0.5° elevation G_G_clear_hor_global equals E_G_clear_hor; below
	/// it the first holds the extraterrestrial input and the second stays 0. The daily sum reads
	/// E_G_clear_hor, so it skips those hours.
	/// </summary>
	internal class Clear_Sky_Stuendlich_Data
	{
		private double _kh_max_global_Unkorregiert;
		private double _G_G_clear_hor_global;
		private double _G_dir_clear_nor_global;
		private double _E_G_clear_hor;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public Clear_Sky_Stuendlich_Data()
		{
		}

		public double kh_max_global_Unkorregiert
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._kh_max_global_Unkorregiert;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._kh_max_global_Unkorregiert = value;
			}
		}

		public double G_G_clear_hor_global
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._G_G_clear_hor_global;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._G_G_clear_hor_global = value;
			}
		}

		/// <summary>
		/// Stays 0 when the sun is below 0.5°.
		/// </summary>
		public double G_dir_clear_nor_global
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._G_dir_clear_nor_global;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._G_dir_clear_nor_global = value;
			}
		}

		public double E_G_clear_hor
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._E_G_clear_hor;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._E_G_clear_hor = value;
			}
		}
	}
}
