/*
 * Calendar helpers for a fixed 365-day year of 8760 hours: month lengths in days and hours, each
 * month's hour span, and the sum of an hourly year series into twelve monthly totals.
 * VerteileJahresStundenZeitschritteAufMonate asks GetStundenBereichEinesMonats for each span, and
 * that method adds up month lengths through the wrapper methods.
 */
using System;
using System.Runtime.CompilerServices;

namespace Galnelio.WetterdatenSynthese
{
	internal static partial class Functions
	{
		/// <summary>
		/// Shared random source for every draw in this class; it must be assigned before the first
		/// draw, because NaechsteZufallszahl calls NextDouble on it and a null throws
		/// NullReferenceException.
		/// </summary>
		internal static Random Rnd;

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetTageImMonat(int p_MonatsNr)
		{
			int monatsIndex = p_MonatsNr - 1;
			// February is always 28 days, so leap years never occur; month numbers outside 1 to 12
			// fall through to 0.
			switch (monatsIndex)
			{
			case 0:
				return 31;
			case 1:
				return 28;
			case 2:
				return 31;
			case 3:
				return 30;
			case 4:
				return 31;
			case 5:
				return 30;
			case 6:
				return 31;
			case 7:
				return 31;
			case 8:
				return 30;
			case 9:
				return 31;
			case 10:
				return 30;
			case 11:
				return 31;
			}
			return 0;
		}

		/// <summary>
		/// The end hour is the total of hours through month p_MonatsNr, and the start hour is the
		/// total before it plus one, so the start is 1-based except for month 1, which starts at 0.
		/// Month 2 gives start 745 and end 1416; month 0 leaves both at 0.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void GetStundenBereichEinesMonats(int p_MonatsNr, ref int p_StartStunde, ref int p_EndeStunde)
		{
			if (p_MonatsNr < 0 || p_MonatsNr > Konstanten.AnzahlMonateImJahr)
			{
				throw new ArgumentOutOfRangeException("p_monatsNr", "p_MonatsNr < 0 OR p_MonatsNr > 12");
			}
			p_StartStunde = 0;
			p_EndeStunde = 0;
			for (int monat = 0; monat < p_MonatsNr; monat++)
			{
				if (monat > 0)
				{
					p_StartStunde = p_StartStunde + StundenImMonat(monat);
				}
				p_EndeStunde = p_EndeStunde + StundenImMonat(monat + 1);
			}
			if (p_MonatsNr > 1)
			{
				p_StartStunde = p_StartStunde + 1;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetStundenImMonat(int p_MonatsIndex_StartbeiEins)
		{
			return TageImMonat(p_MonatsIndex_StartbeiEins) * Konstanten.AnzahlStundenAmTag;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double[] VerteileJahresStundenZeitschritteAufMonate(double[] p_JahresStundenZeitschritte)
		{
			if (p_JahresStundenZeitschritte == null)
			{
				throw new ArgumentNullException("p_JahresStundenZeitschritte");
			}
			if (p_JahresStundenZeitschritte.Length != Konstanten.AnzahlStundenImJahr)
			{
				throw new ArgumentOutOfRangeException("p_JahresStundenZeitschritte", "p_JahresStundenZeitschritte.Length != 8760");
			}
			double[] monatsSummen = new double[Konstanten.AnzahlMonateImJahr];
			int startStunde = 0;
			int endeStunde = 0;
			for (int monat = 1; monat <= Konstanten.AnzahlMonateImJahr; monat++)
			{
				GetStundenBereichEinesMonats(monat, ref startStunde, ref endeStunde);
				// Turning the 1-based start back into a 0-based index makes months meet without
				// gap or overlap: month 1 reads indices 0 to 743, month 2 reads 744 to 1415.
				int stunde = (startStunde == 0) ? 0 : (startStunde - 1);
				while (stunde < endeStunde)
				{
					monatsSummen[monat - 1] += p_JahresStundenZeitschritte[stunde];
					stunde++;
				}
			}
			return monatsSummen;
		}
	}
}
