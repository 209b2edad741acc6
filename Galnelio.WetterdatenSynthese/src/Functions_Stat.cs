/*
 * Random and statistical routines: normal deviates drawn from the shared Rnd, the regularized
 * incomplete beta function, and a heap sort that orders indices by value. Thin wrappers around
 * Math and Random sit between them, so betai reaches betacf through Kettenbruch and gammln through
 * LogGamma. When the continued fraction does not converge, the value -99 is passed upward instead
 * of an exception.
 */
using System;
using System.Runtime.CompilerServices;

namespace Galnelio.WetterdatenSynthese
{
	internal static partial class Functions
	{
		/// <summary>
		/// Subtracts (1-u)^0.135 from u^0.135 for one uniform draw u, which is symmetric around
		/// zero: u = 0.5 gives exactly 0, u and 1-u give opposite signs, and the result scales
		/// linearly with sigma.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Gleich_in_Normal(double sigma)
		{
			double zufallszahl = NaechsteZufallszahl(Rnd);
			return sigma * (Potenz(zufallszahl, 0.135) - Potenz(1.0 - zufallszahl, 0.135)) / 0.1975;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Gleich_in_Normal(int method, double sigma)
		{
			// Both draws happen before the switch, so every method, including 2 and the default,
			// first advances Rnd by two values.
			double zufall1 = NaechsteZufallszahl(Rnd);
			double zufall2 = NaechsteZufallszahl(Rnd);
			switch (method)
			{
			// Box-Muller: the angle comes from zufall1 and the radius from -2 ln(zufall2).
			case 1:
				return sigma * Sinus(6.283185307179586 * zufall1) * Wurzel(-2.0 * Logarithmus(zufall2));
			case 2:
			{
				double v1;
				double v2;
				double radiusQuadrat;
				// Polar method: points are drawn again until they lie strictly inside the unit
				// circle and off the origin, which keeps the logarithm and the division finite.
				do
				{
					v1 = 2.0 * NaechsteZufallszahl(Rnd) - 1.0;
					v2 = 2.0 * NaechsteZufallszahl(Rnd) - 1.0;
					radiusQuadrat = v1 * v1 + v2 * v2;
				}
				while (radiusQuadrat == 0.0 || radiusQuadrat >= 1.0);
				double faktor = Wurzel(-2.0 * Logarithmus(radiusQuadrat) / radiusQuadrat);
				return sigma * v1 * faktor;
			}
			default:
				return GleichInNormalEinfach(sigma);
			}
		}

		/// <summary>
		/// Regularized incomplete beta I_X(a, b): below (a+1)/(a+b+2), which is 0.5 for a = b = 1,
		/// the continued fraction is used directly; above it, the symmetry 1 - I_(1-X)(b, a) is
		/// used. At X of exactly 0 or 1 the prefactor is 0, so the result is 0 or 1.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double betai(double a, double b, double X)
		{
			double vorfaktor;
			if (X == 0.0 || X == 1.0)
			{
				vorfaktor = 0.0;
			}
			else
			{
				vorfaktor = Exponent(LogGamma(a + b) - LogGamma(a) - LogGamma(b) + a * Logarithmus(X) + b * Logarithmus(1.0 - X));
			}
			double kettenbruch;
			if (X < (a + 1.0) / (a + b + 2.0))
			{
				kettenbruch = Kettenbruch(a, b, X);
				// This test catches both the -99 marker and NaN, since every comparison with NaN
				// is false.
				if (!(kettenbruch > -98.0))
				{
					return -99.0;
				}
				return vorfaktor * kettenbruch / a;
			}
			kettenbruch = Kettenbruch(b, a, 1.0 - X);
			if (!(kettenbruch > -98.0))
			{
				return -99.0;
			}
			return 1.0 - vorfaktor * kettenbruch / b;
		}

		/// <summary>
		/// Evaluates the continued fraction two terms per step, dividing everything by bpp so
		/// values stay in range, which is why bz becomes 1. It stops once az changes by less than
		/// 1e-4 relative, and returns -99 after 5000 steps without that.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double betacf(double a, double b, double X)
		{
			const int maxIterationen = 5000;
			const double genauigkeit = 0.0001;
			double result = 0.0;
			double am = 1.0;
			double bm = 1.0;
			double az = 1.0;
			double qab = a + b;
			double qap = a + 1.0;
			double qam = a - 1.0;
			double bz = 1.0 - qab * X / qap;
			for (int iteration = 1; iteration <= maxIterationen; iteration++)
			{
				double m = iteration;
				double tem = m + m;
				double d = m * (b - m) * X / ((qam + tem) * (a + tem));
				double ap = az + d * am;
				double bp = bz + d * bm;
				d = -(a + m) * (qab + m) * X / ((qap + tem) * (a + tem));
				double app = ap + d * az;
				double bpp = bp + d * bz;
				double azAlt = az;
				am = ap / bpp;
				bm = bp / bpp;
				az = app / bpp;
				bz = 1.0;
				if (Betrag(az - azAlt) < genauigkeit * Betrag(az))
				{
					return az;
				}
				result = -99.0;
			}
			return result;
		}

		/// <summary>
		/// Natürlicher Logarithmus der Gammafunktion für xx &gt; 0 (Lanczos-Näherung, Fehler unter 2e-10).
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double gammln(double xx)
		{
			double[] koeffizienten = { 76.18009172947146, -86.50532032941677, 24.01409824083091, -1.231739572450155, 0.1208650973866179e-2, -0.5395239384953e-5 };
			double x = xx;
			double y = xx;
			double tmp = x + 5.5;
			tmp -= (x + 0.5) * Logarithmus(tmp);
			double reihe = 1.000000000190015;
			for (int j = 0; j < koeffizienten.Length; j++)
			{
				y += 1.0;
				reihe += koeffizienten[j] / y;
			}
			// 2.5066282746310005 is the square root of 2π; gammln(1) comes out near 0 because Γ(1)
			// = 1.
			return -tmp + Logarithmus(2.5066282746310005 * reihe / x);
		}

		/// <summary>
		/// Polar-method deviate with unit spread that returns v2 of the accepted pair; the loop
		/// rejects only points on or outside the unit circle.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double gasdev()
		{
			double v1;
			double v2;
			double radiusQuadrat;
			do
			{
				v1 = 2.0 * NaechsteZufallszahl(Rnd) - 1.0;
				v2 = 2.0 * NaechsteZufallszahl(Rnd) - 1.0;
				radiusQuadrat = v1 * v1 + v2 * v2;
			}
			while (radiusQuadrat >= 1.0);
			double faktor = Wurzel(-2.0 * Logarithmus(radiusQuadrat) / radiusQuadrat);
			return v2 * faktor;
		}

		/// <summary>
		/// Heap sort of the indices 0 to 59 by their values in p_ar1_series1, returned in ascending
		/// value order, so the array needs at least 60 entries. The first 30 passes build a max
		/// heap while links falls to 0. Each later pass moves the largest remaining index to
		/// position rechts. The method returns on pass 89, well inside the 10000 limit.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int[] getIndexArr(double[] p_ar1_series1)
		{
			int anzahl = 60;
			int[] indizes = new int[60];
			for (int k = 0; k < anzahl; k++)
			{
				indizes[k] = k;
			}
			int links = anzahl / 2;
			int rechts = anzahl - 1;
			int durchlauf = 1;
			while (durchlauf <= 10000)
			{
				int indexWert;
				double wert;
				if (links > 0)
				{
					links--;
					indexWert = indizes[links];
					wert = p_ar1_series1[indexWert];
				}
				else
				{
					indexWert = indizes[rechts];
					wert = p_ar1_series1[indexWert];
					indizes[rechts] = indizes[0];
					rechts--;
					if (rechts == 0)
					{
						indizes[0] = indexWert;
						return indizes;
					}
				}
				int i = links;
				int j = links * 2 + 1;
				while (j <= rechts)
				{
					// j moves to the larger child so that a parent is never smaller than either
					// child; setting j past rechts ends the sift.
					if (j < rechts && p_ar1_series1[indizes[j]] < p_ar1_series1[indizes[j + 1]])
					{
						j++;
					}
					if (wert < p_ar1_series1[indizes[j]])
					{
						indizes[i] = indizes[j];
						i = j;
						j = j * 2 + 1;
					}
					else
					{
						j = rechts + 1;
					}
				}
				indizes[i] = indexWert;
				durchlauf++;
			}
			return indizes;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int StundenImMonat(int p_MonatsIndex_StartbeiEins)
		{
			return GetStundenImMonat(p_MonatsIndex_StartbeiEins);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int TageImMonat(int p_MonatsNr)
		{
			return GetTageImMonat(p_MonatsNr);
		}

		/// <summary>
		/// The cast means any argument other than a Random throws InvalidCastException; NextDouble
		/// returns values from 0 up to but not including 1.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double NaechsteZufallszahl(object a)
		{
			return ((Random)a).NextDouble();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Potenz(double a, double b)
		{
			return Math.Pow(a, b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Sinus(double a)
		{
			return Math.Sin(a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Logarithmus(double a)
		{
			return Math.Log(a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Wurzel(double a)
		{
			return Math.Sqrt(a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GleichInNormalEinfach(double sigma)
		{
			return Gleich_in_Normal(sigma);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void InitialisiereArray(object a, RuntimeFieldHandle b)
		{
			RuntimeHelpers.InitializeArray((Array)a, b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double LogGamma(double xx)
		{
			return gammln(xx);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Exponent(double a)
		{
			return Math.Exp(a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Kettenbruch(double a, double b, double X)
		{
			return betacf(a, b, X);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Betrag(double a)
		{
			return Math.Abs(a);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Aufrunden(double a)
		{
			return Math.Ceiling(a);
		}
	}
}
