#region #### using ####
using System;

using System.Xml.Serialization;
using Galnelio.Common.Base;
using Galnelio.Common.Data;

using Galnelio.Typ;
#endregion

namespace Galnelio.Artikel.PVM.Data
{
	#region #### Class Rahmen ####
	/// <summary>
	/// Der Rahmentyp eines PV-Moduls
	/// </summary>
	[Serializable()]
	public class Rahmen : IEquatable<Rahmen>, ICloneable
	{
		#region #### Construct ####

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Rahmen"/>
		/// </summary>
		public Rahmen() { }

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Rahmen"/>
		/// </summary>
		/// <param name="p_Rahmen">Der Rahmentyp</param>
		public Rahmen(Rahmen p_Rahmen)
		{
			// Both the source and its Typ must be non-null; otherwise Typ stays null.
			if ((p_Rahmen != null) && (p_Rahmen.Typ != null))
			{
				this.Typ = p_Rahmen.Typ.Copy();
			}
		}

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Rahmen"/>
		/// </summary>
		/// <param name="p_PVModulrahmen">Der Rahmentyp</param>
		public Rahmen(PVModulrahmen p_PVModulrahmen)
		{
			// The frame type is copied, so the new frame does not share the caller's instance.
			if (p_PVModulrahmen != null)
			{
				this.Typ = p_PVModulrahmen.Copy();
			}
		}
		#endregion

		#region #### Eigenschaften ####
		/// <summary>
		/// Der Rahmentyp
		/// </summary>
		[XmlElement(ElementName = "RAHMENART")]
		public PVModulrahmen Typ { get; set; }
		#endregion

		#region #### Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie der Instanz
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public Rahmen Copy()
		{
			return new Rahmen(this);
		}
		#endregion

		#region #### Gleichheit ####
		/// <summary>
		/// Vergleicht zwei Instanzen auf Gleichheit
		/// </summary>
		/// <param name="p_ObjA">Die erste einstanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool Equals(Rahmen p_ObjA, Rahmen p_ObjB)
		{
			// The casts to object make these plain reference tests; the overloaded == would
			// recurse into this method.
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

			// The frames are equal exactly when their Typ values are equal under Typ's own !=
			// operator, both null included.
			if (p_ObjB.Typ != p_ObjA.Typ)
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
		public static bool operator ==(Rahmen p_ObjA, Rahmen p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		/// <summary>
		/// Prüft ob zwei Instanzen nicht gleich sind
		/// </summary>
		/// <param name="p_ObjA">die erste Instanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool operator !=(Rahmen p_ObjA, Rahmen p_ObjB)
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
			return Copy();
		}

		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="object"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public override bool Equals(object other)
		{
			// A non-Rahmen argument becomes null and so compares unequal.
			return Equals(this, other as Rahmen);
		}

		/// <summary>
		/// Ermittelt einen HashCode für die Instanz
		/// </summary>
		/// <returns>Der ermittelte HashCode</returns>
		public override int GetHashCode()
		{
			return ((object)this.Typ == null) ? 0 : this.Typ.GetHashCode();
		}
		#endregion

		#region #### Schnittstelle ####
		#region #### IEquatable ####
		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="Rahmen"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public bool Equals(Rahmen other)
		{
			return Equals(this, other);
		}
		#endregion
		#endregion
	}
	#endregion
}
