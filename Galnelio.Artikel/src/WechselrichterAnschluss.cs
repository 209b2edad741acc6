/*
 * Describes one inverter connection as a connector type plus a minimum and a maximum
 * cross-section, with value equality over all three parts. Copy and Clone both run through the
 * three-argument constructor, which passes each non-null part through its own Copy method and
 * leaves a null part null.
 */
using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel
{
	public partial class Wechselrichter
	{
		/// <summary>
		/// Anschluss eines Wechselrichters (AnschlussDC, AnschlussDCOptional, AnschlussAC): die
		/// Anschlussart und der zulässige Leiterquerschnitt in mm².
		/// </summary>
		[Serializable]
		public class Anschluss : IEquatable<Anschluss>, ICloneable
		{
			public Anschluss() { }

			public Anschluss(Galnelio.Typ.Anschluss p_AnschlussTyp, WertMitEinheit p_MinQuerschnitt, WertMitEinheit p_MaxQuerschnitt)
			{
				if (p_AnschlussTyp != null) AnschlussTyp = p_AnschlussTyp.Copy();
				if (p_MinQuerschnitt != null) MinQuerschnitt = p_MinQuerschnitt.Copy();
				if (p_MaxQuerschnitt != null) MaxQuerschnitt = p_MaxQuerschnitt.Copy();
			}

			[XmlElement(ElementName = "ANSCHLUSSART")]
			public Galnelio.Typ.Anschluss AnschlussTyp { get; set; }

			[XmlElement(ElementName = "MIN_QUERSCHNITT")]
			public WertMitEinheit MinQuerschnitt { get; set; }

			[XmlElement(ElementName = "MAX_QUERSCHNITT")]
			public WertMitEinheit MaxQuerschnitt { get; set; }

			public Anschluss Copy()
			{
				return new Anschluss(AnschlussTyp, MinQuerschnitt, MaxQuerschnitt);
			}

			/// <summary>
			/// Arguments that are the same reference, including both null, count as equal, and a
			/// single null counts as unequal. Otherwise the connector type and both cross-sections
			/// are each compared with ==, and the connections are equal only when all three
			/// comparisons hold.
			/// </summary>
			public static bool Equals(Anschluss p_ObjA, Anschluss p_ObjB)
			{
				if ((object)p_ObjA == (object)p_ObjB) return true;
				if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
				return p_ObjA.AnschlussTyp == p_ObjB.AnschlussTyp && p_ObjA.MinQuerschnitt == p_ObjB.MinQuerschnitt && p_ObjA.MaxQuerschnitt == p_ObjB.MaxQuerschnitt;
			}

			public static bool operator ==(Anschluss p_ObjA, Anschluss p_ObjB) { return Equals(p_ObjA, p_ObjB); }

			public static bool operator !=(Anschluss p_ObjA, Anschluss p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

			public override bool Equals(object obj) { return Equals(this, obj as Anschluss); }

			public bool Equals(Anschluss other) { return Equals(this, other); }

			/// <summary>
			/// Only the connector type feeds the hash, so connections that differ only in
			/// cross-section share a hash code. A null type gives 0.
			/// </summary>
			public override int GetHashCode() { return AnschlussTyp == null ? 0 : AnschlussTyp.GetHashCode(); }

			public object Clone() { return Copy(); }
		}
	}
}
