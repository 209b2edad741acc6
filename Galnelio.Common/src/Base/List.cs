using System;
using System.Collections.Generic;

namespace Galnelio.Common.Base
{
	/// <summary>
	/// Basisliste aller Artikel-Listen. Der XmlSerializer behandelt sie wie eine gewöhnliche Liste;
	/// zwei Listen sind gleich, wenn sie gleich viele Elemente haben und diese paarweise gleich sind.
	/// Eine fehlende (null) und eine leere Liste gelten als gleich, weil der XmlSerializer beim Lesen
	/// für eine fehlende Liste eine leere anlegt.
	/// </summary>
	[Serializable]
	public class List<T> : System.Collections.Generic.List<T>, ICloneable
	{
		public List() { }

		/// <summary>
		/// Kopierkonstruktor: übernimmt die Elemente (nicht kopiert) der Quelle; null ergibt eine leere Liste.
		/// </summary>
		public List(IEnumerable<T> p_Liste)
		{
			if (p_Liste != null)
			{
				AddRange(p_Liste);
			}
		}

		public virtual object Clone()
		{
			return new List<T>(this);
		}

		public static bool Equals(List<T> p_ObjA, List<T> p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null) return p_ObjB.Count == 0;
			if ((object)p_ObjB == null) return p_ObjA.Count == 0;
			if (p_ObjA.Count != p_ObjB.Count) return false;
			for (int i = 0; i < p_ObjA.Count; i++)
			{
				if (!Object.Equals(p_ObjA[i], p_ObjB[i])) return false;
			}
			return true;
		}

		public static bool operator ==(List<T> p_ObjA, List<T> p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		public static bool operator !=(List<T> p_ObjA, List<T> p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}

		public override bool Equals(object obj)
		{
			return Equals(this, obj as List<T>);
		}

		public override int GetHashCode()
		{
			return Count;
		}
	}
}
