/*
 * Defines a curve point whose X and Y are written as XML attributes, and a list of such points.
 * The list's Clone builds new Punkt objects, so editing a cloned curve leaves the source
 * untouched.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein Kurvenpunkt (x, y).
	/// </summary>
	[Serializable]
	public class Punkt
	{
		public Punkt() { }

		public Punkt(double p_X, double p_Y)
		{
			x = p_X;
			y = p_Y;
		}

		[XmlAttribute(AttributeName = "X")]
		public double x { get; set; }

		[XmlAttribute(AttributeName = "Y")]
		public double y { get; set; }

		public override bool Equals(object obj)
		{
			Punkt anderer = obj as Punkt;
			return anderer != null && anderer.x == x && anderer.y == y;
		}

		public override int GetHashCode() { return x.GetHashCode() ^ y.GetHashCode(); }
	}

	/// <summary>
	/// Die Punkte einer Kurve; Clone kopiert auch die Punkte.
	/// </summary>
	[Serializable]
	public class PunktListe : Base.List<Punkt>
	{
		public PunktListe() { }

		public PunktListe(IEnumerable<Punkt> p_Punkte)
			: base(p_Punkte)
		{ }

		public override object Clone()
		{
			PunktListe kopie = new PunktListe();
			foreach (Punkt punkt in this)
			{
				// Null entries stay null and the order is kept, so the copy has the same count and
				// indexes.
				kopie.Add(punkt == null ? null : new Punkt(punkt.x, punkt.y));
			}
			return kopie;
		}
	}
}
