/*
 * Holds one protection class as an integer, which XML serialization writes as the SCHUTZART
 * element, and gives it value equality: Equals, == and != all compare Schutzart, and Copy yields
 * an independent instance.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Anforderungen an den Aufstellort, angegeben durch die IP-Schutzart (z. B. 65 für IP65).
	/// </summary>
	[Serializable]
	public class Aufstellort
	{
		public Aufstellort() { }

		public Aufstellort(int p_Schutzart)
		{
			Schutzart = p_Schutzart;
		}

		[XmlElement(ElementName = "SCHUTZART")]
		public int Schutzart { get; set; }

		public Aufstellort Copy()
		{
			return new Aufstellort(Schutzart);
		}

		public static bool Equals(Aufstellort p_ObjA, Aufstellort p_ObjB)
		{
			// The object casts make these reference tests; comparing the typed values with ==
			// would call this operator again and never return.
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Schutzart == p_ObjB.Schutzart;
		}

		public static bool operator ==(Aufstellort p_ObjA, Aufstellort p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Aufstellort p_ObjA, Aufstellort p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Aufstellort); }

		public override int GetHashCode() { return Schutzart; }
	}
}
