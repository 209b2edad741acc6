/*
 * Holds one day's per-hour series as parallel arrays indexed by hour: global and clear-sky global
 * horizontal values, their indices, extraterrestrial horizontal values and solar positions. It
 * also holds the day and month numbers. The constructor sizes every array to
 * Konstanten.AnzahlStundenAmTag, and the properties hand out and replace the arrays themselves
 * rather than copies.
 */
using System.Runtime.CompilerServices;
using Galnelio.WetterdatenSynthese.Data;

namespace Galnelio.WetterdatenSynthese
{
	internal class ClearnessIndex_Stuendlich_Data
	{
		private double[] _kh_global;
		private double[] _G_G_hor_global;
		private double[] _k_clear_sky_global;
		private double[] _G_G_clear_hor_global;
		private double[] _ExtraTerrestrischeHorizontalStahlung;
		private SonnenStandData[] _SonnenStand;
		private int _Tag;
		private int _Monat;

		/// <summary>
		/// All arrays get the same length, so one hour index addresses every series. Numeric
		/// entries start at 0 until a caller fills them.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public ClearnessIndex_Stuendlich_Data()
		{
			this.kh_global = new double[Konstanten.AnzahlStundenAmTag];
			this.G_G_hor_global = new double[Konstanten.AnzahlStundenAmTag];
			this.k_clear_sky_global = new double[Konstanten.AnzahlStundenAmTag];
			this.G_G_clear_hor_global = new double[Konstanten.AnzahlStundenAmTag];
			this.ExtraTerrestrischeHorizontalStahlung = new double[Konstanten.AnzahlStundenAmTag];
			this.SonnenStand = new SonnenStandData[Konstanten.AnzahlStundenAmTag];
		}

		/// <summary>
		/// The getter returns the stored array, so writes through it change this object. The setter
		/// installs any array without checking it, including null or one of another length, which
		/// would break the shared hour indexing.
		/// </summary>
		public double[] kh_global
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._kh_global;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._kh_global = value;
			}
		}

		public double[] G_G_hor_global
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._G_G_hor_global;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._G_G_hor_global = value;
			}
		}

		public double[] k_clear_sky_global
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._k_clear_sky_global;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._k_clear_sky_global = value;
			}
		}

		public double[] G_G_clear_hor_global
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

		public double[] ExtraTerrestrischeHorizontalStahlung
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._ExtraTerrestrischeHorizontalStahlung;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._ExtraTerrestrischeHorizontalStahlung = value;
			}
		}

		/// <summary>
		/// Entries hold the default value of SonnenStandData until a caller assigns them.
		/// </summary>
		public SonnenStandData[] SonnenStand
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._SonnenStand;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._SonnenStand = value;
			}
		}

		/// <summary>
		/// Tag and Monat start at 0. Nothing here derives one from the other, so callers must set
		/// both.
		/// </summary>
		public int Tag
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._Tag;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._Tag = value;
			}
		}

		public int Monat
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this._Monat;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this._Monat = value;
			}
		}
	}
}
