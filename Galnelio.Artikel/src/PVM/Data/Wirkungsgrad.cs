#region #### using ####
using System;
using System.Xml.Serialization;
using Galnelio.Common.Base;
using Galnelio.Common.Data;
using Galnelio.Typ;
#endregion

namespace Galnelio.Artikel.PVM.Data
{
	#region #### Class Wirkungsgrad ####
	/// <summary>
	/// Der Wirkungsgrad eines PV-Moduls
	/// </summary>
	[Serializable()]
	public class Wirkungsgrad : IEquatable<Wirkungsgrad>, ICloneable
	{
		#region #### Construct ####

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgrad"/>
		/// </summary>
		public Wirkungsgrad() { }

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgrad"/>
		/// </summary>
		/// <param name="p_Eta_Absolut">Der Absolutwert des Wirkungsgrades</param>
		public Wirkungsgrad(WertMitEinheit p_Eta_Absolut)
		{
			// A null value leaves Eta_Absolut null; any other value is copied so the caller's
			// instance is not shared.
			if (p_Eta_Absolut != null)
			{
				this.Eta_Absolut = p_Eta_Absolut.Copy();
			}
		}

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Wirkungsgrad"/>
		/// </summary>
		/// <param name="p_Wirkungsgrad">Der Wirkungsgrad</param>
		public Wirkungsgrad(Wirkungsgrad p_Wirkungsgrad)
		{
			// A null source or a null Eta_Absolut both give an instance without a value.
			if ((p_Wirkungsgrad != null) && (p_Wirkungsgrad.Eta_Absolut != null))
			{
				this.Eta_Absolut = p_Wirkungsgrad.Eta_Absolut.Copy();
			}
		}
		#endregion

		#region #### Eigenschaften ####
		/// <summary>
		/// Der Absolutwert des Wirkungsgrades
		/// </summary>
		[XmlElement(ElementName = "ETA_ABSOLUT")]
		public WertMitEinheit Eta_Absolut { get; set; }
		#endregion

		#region #### Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie der Instanz
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public Wirkungsgrad Copy()
		{
			return new Wirkungsgrad(this);
		}
		#endregion

		#region #### Gleichheit ####
		/// <summary>
		/// Vergleicht zwei Instanzen auf Gleichheit
		/// </summary>
		/// <param name="p_ObjA">Die erste einstanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool Equals(Wirkungsgrad p_ObjA, Wirkungsgrad p_ObjB)
		{
			// The casts to object keep these null tests off the overloaded == and out of endless
			// recursion.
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

			// Equality rests only on Eta_Absolut, compared with its own != operator; both null
			// counts as equal.
			if (p_ObjB.Eta_Absolut != p_ObjA.Eta_Absolut)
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
		public static bool operator ==(Wirkungsgrad p_ObjA, Wirkungsgrad p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		/// <summary>
		/// Prüft ob zwei Instanzen nicht gleich sind
		/// </summary>
		/// <param name="p_ObjA">die erste Instanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool operator !=(Wirkungsgrad p_ObjA, Wirkungsgrad p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}
		#endregion

		#region #### überladene Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie des Objektes
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public virtual object Clone()
		{
			// Clone builds the copy straight from the copy constructor, the same way Copy does.
			return new Wirkungsgrad(this);
		}

		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="object"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public override bool Equals(object other)
		{
			// A non-Wirkungsgrad argument turns into null through "as" and yields false.
			return Equals(this, other as Wirkungsgrad);
		}

		/// <summary>
		/// Ermittelt einen HashCode für die Instanz
		/// </summary>
		/// <returns>Der ermittelte HashCode</returns>
		public override int GetHashCode()
		{
			return ((object)this.Eta_Absolut == null) ? 0 : this.Eta_Absolut.GetHashCode();
		}
		#endregion

		#region #### Schnittstelle ####
		#region #### IEquatable ####
		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="Wirkungsgrad"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public bool Equals(Wirkungsgrad other)
		{
			return Equals(this, other);
		}
		#endregion
		#endregion
	}
	#endregion
}
