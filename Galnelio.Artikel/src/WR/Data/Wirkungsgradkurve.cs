#region #### using ####
using System;
using System.Xml.XPath;
using System.Xml.Serialization;

using Galnelio.Common.Base;
using Galnelio.Common.Data;
#endregion

namespace Galnelio.Artikel.WR.Data
{
	#region #### Class Wirkungsgradkurve ####

	/// <summary>
	/// Eine Wirkungsgradkurve
	/// </summary>
	[Serializable()]
	public class Wirkungsgradkurve : IEquatable<Wirkungsgradkurve>, ICloneable
	{
		#region #### Construct ####

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgradkurve"/>
		/// </summary>
		public Wirkungsgradkurve() { }

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgradkurve"/>
		/// </summary>
		/// <param name="p_UEingang">Die Eingangsspannung</param>
		/// <param name="p_Punkte">Die Punkte der Kurve</param>
		public Wirkungsgradkurve(WertMitEinheit p_UEingang, PunktListe p_Punkte)
		{
			// A null voltage leaves UEingang null instead of sharing or inventing a value, so the
			// curve never holds the caller's instance.
			if (p_UEingang != null)
			{
				this.UEingang = p_UEingang.Copy();
			}

			if (p_Punkte != null)
			{
				// Clone gives the curve its own point list, so later edits to the caller's list do
				// not change this curve.
				this.Punkte = (PunktListe)p_Punkte.Clone();
			}
		}

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgradkurve"/>
		/// </summary>
		/// <param name="p_Wirkungsgradkurve">die Wirkungsgradkurve</param>
		public Wirkungsgradkurve(Wirkungsgradkurve p_Wirkungsgradkurve)
		{
			// A null source gives an empty curve with both members null, so Copy on a fresh
			// instance never throws.
			if (p_Wirkungsgradkurve != null)
			{
				if (p_Wirkungsgradkurve.UEingang != null)
				{
					this.UEingang = p_Wirkungsgradkurve.UEingang.Copy();
				}

				if (p_Wirkungsgradkurve.Punkte != null)
				{
					this.Punkte = (PunktListe)p_Wirkungsgradkurve.Punkte.Clone();
				}
			}
		}
		#endregion

		#region #### Eigenschaften ####
		/// <summary>
		/// Die Startspannung der Kurve
		/// </summary>
		[XmlElement(ElementName = "U_EINGANG")]
		public WertMitEinheit UEingang { get; set; }

		/// <summary>
		/// die Punkteliste der Kurve
		/// </summary>
		[XmlArray(ElementName = "PUNKTE")]
		public PunktListe Punkte { get; set; }
		#endregion

		#region #### Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie der Instanz
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public Wirkungsgradkurve Copy()
		{
			// Copy goes through the copy constructor, so Copy and Clone always copy the same
			// members.
			return new Wirkungsgradkurve(this);
		}
		#endregion

		#region #### Gleichheit ####
		/// <summary>
		/// Vergleicht zwei Instanzen auf Gleichheit
		/// </summary>
		/// <param name="p_ObjA">Die erste einstanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool Equals(Wirkungsgradkurve p_ObjA, Wirkungsgradkurve p_ObjB)
		{
			// The casts to object make these null tests compare references; using the overloaded
			// == here would call Equals again and never return.
			if (((object)p_ObjA == null) && ((object)p_ObjB == null))
			{
				return true;
			}
			else if ((object)p_ObjA == null)
			{
				return false;
			}
			else if ((object)p_ObjB == null)
			{
				return false;
			}

			// The members are compared with their own != operators, so two curves are equal only
			// when those operators say both voltage and points match; two null members count as
			// equal.
			if (p_ObjA.UEingang != p_ObjB.UEingang)
			{
				return false;
			}

			if (p_ObjA.Punkte != p_ObjB.Punkte)
			{
				return false;
			}

			return true;
		}
		#endregion

		#region #### Operatoren ####
		/// <summary>
		/// Prüft ob zwei Instanzen gleich sind
		/// </summary>
		/// <param name="p_ObjA">die erste Instanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool operator ==(Wirkungsgradkurve p_ObjA, Wirkungsgradkurve p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		/// <summary>
		/// Prüft ob zwei Instanzen nicht gleich sind
		/// </summary>
		/// <param name="p_ObjA">die erste Instanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool operator !=(Wirkungsgradkurve p_ObjA, Wirkungsgradkurve p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}
		#endregion

		#region #### überladene Funktionen ####
		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="Object"/>
		/// </summary>
		/// <param name="obj">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public override bool Equals(object obj)
		{
			// An argument that is not a Wirkungsgradkurve becomes null through "as" and so
			// compares as unequal to this instance, which is never null.
			return Equals(this, obj as Wirkungsgradkurve);
		}

		/// <summary>
		/// Ermittelt einen HashCode für die Instanz
		/// </summary>
		/// <returns>Der ermittelte HashCode</returns>
		public override int GetHashCode()
		{
			return ((object)UEingang == null) ? 0 : UEingang.GetHashCode();
		}
		#endregion

		#region #### Schnittstelle ####

		#region #### IEquatable ####
		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="Wirkungsgradkurve"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public bool Equals(Wirkungsgradkurve other)
		{
			return Equals(this, other);
		}
		#endregion

		#region #### ICloneable ####
		/// <summary>
		/// Erstellt eine Kopie des Objektes
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public object Clone()
		{
			return Copy();
		}
		#endregion

		#endregion
	}
	#endregion
}
