#region #### using ####
using System;
using System.Xml.Serialization;
using Galnelio.Common.Base;
using Galnelio.Common.Data;

using Galnelio.Typ;
#endregion

namespace Galnelio.Artikel.PVM.Data
{
	#region #### Class Zelle ####
	/// <summary>
	/// Die Modulzellen
	/// </summary>
	[Serializable()]
	public class Zelle : IEquatable<Zelle>, ICloneable
	{
		#region #### Construct ####

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Zelle"/>
		/// </summary>
		public Zelle() { }

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Zelle"/>
		/// </summary>
		/// <param name="p_ModelParameter">Das Modell</param>
		/// <param name="p_Zellen">Die Zellentechnologie</param>
		/// <param name="p_Zellenmaterial">Das Zellenmaterial</param>
		public Zelle(ModelParameter p_ModelParameter, Zellen p_Zellen, Zellenmaterial p_Zellenmaterial)
		{
			// Each null argument leaves its member null; every non-null one is copied, so the cell
			// owns its parts.
			if (p_ModelParameter != null)
			{
				this.ModelParameter = p_ModelParameter.Copy();
			}

			if (p_Zellen != null)
			{
				this.Zellen = p_Zellen.Copy();
			}

			if (p_Zellenmaterial != null)
			{
				this.Zellenmaterial = p_Zellenmaterial.Copy();
			}
		}

		/// <summary>
		/// Erzeugt eine neue Instanz der <see cref="Zelle"/>
		/// </summary>
		/// <param name="p_Zelle">Das Model</param>
		public Zelle(Zelle p_Zelle)
		{
			// A null source yields a cell with all three members null instead of throwing.
			if (p_Zelle != null)
			{
				if (p_Zelle.ModelParameter != null)
				{
					this.ModelParameter = p_Zelle.ModelParameter.Copy();
				}

				if (p_Zelle.Zellen != null)
				{
					this.Zellen = p_Zelle.Zellen.Copy();
				}

				if (p_Zelle.Zellenmaterial != null)
				{
					this.Zellenmaterial = p_Zelle.Zellenmaterial.Copy();
				}
			}
		}
		#endregion

		#region #### Eigenschaften ####
		/// <summary>
		/// Das rechnentechnische Modell
		/// </summary>
		[XmlElement(ElementName = "MODEL_PARAMETER")]
		public ModelParameter ModelParameter { get; set; }

		/// <summary>
		/// Die Zellentechnologie
		/// </summary>
		[XmlElement(ElementName = "ZELLEN_TECHNOLOGIE")]
		public Zellen Zellen { get; set; }

		/// <summary>
		/// Das Zellenmaterial
		/// </summary>
		[XmlElement(ElementName = "ZELLEN_MATERIAL")]
		public Zellenmaterial Zellenmaterial { get; set; }
		#endregion

		#region #### Gleichheit ####
		/// <summary>
		/// Vergleicht zwei Instanzen auf Gleichheit
		/// </summary>
		/// <param name="p_ObjA">Die erste einstanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool Equals(Zelle p_ObjA, Zelle p_ObjB)
		{
			// The casts to object keep these null tests from calling the overloaded == and so
			// looping back into this method.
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

			// Each member goes through its own != operator; the first mismatch ends the
			// comparison, and a pair of null members counts as matching.
			if (p_ObjB.ModelParameter != p_ObjA.ModelParameter)
			{
				return false;
			}

			if (p_ObjB.Zellen != p_ObjA.Zellen)
			{
				return false;
			}

			if (p_ObjB.Zellenmaterial != p_ObjA.Zellenmaterial)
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
		public static bool operator ==(Zelle p_ObjA, Zelle p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		/// <summary>
		/// Prüft ob zwei Instanzen nicht gleich sind
		/// </summary>
		/// <param name="p_ObjA">die erste Instanz des Vergleichs</param>
		/// <param name="p_ObjB">Die zweite Instanz des Vergleichs</param>
		/// <returns>Vergleichsergebnis</returns>
		public static bool operator !=(Zelle p_ObjA, Zelle p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}
		#endregion

		#region #### Funktionen ####
		/// <summary>
		/// Erstellt eine Kopie der Instanz
		/// </summary>
		/// <returns>Die kopierte Instanz</returns>
		public Zelle Copy()
		{
			return new Zelle(this);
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
			// Passing something other than a Zelle gives null through "as", which makes the result
			// false.
			return Equals(this, other as Zelle);
		}

		/// <summary>
		/// Ermittelt einen HashCode für die Instanz
		/// </summary>
		/// <returns>Der ermittelte HashCode</returns>
		public override int GetHashCode()
		{
			// Equal cells have equal cell materials, whose hash code follows their text key.
			return ((object)this.Zellenmaterial == null) ? 0 : this.Zellenmaterial.GetHashCode();
		}
		#endregion

		#region #### Schnittstelle ####
		#region #### IEquatable ####
		/// <summary>
		/// Prüft ob die Instanz gleich ist <see cref="Zelle"/>
		/// </summary>
		/// <param name="other">Der Wert der geprüft wird</param>
		/// <returns>Vergleichsergebnis</returns>
		public bool Equals(Zelle other)
		{
			return Equals(this, other);
		}
		#endregion
		#endregion
	}
	#endregion
}
