/*
 * Identifies a manufacturer by ID and name for XML serialization and compares two manufacturers by
 * both fields, through Equals, ==, != and IEquatable alike.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Hersteller eines Artikels.
	/// </summary>
	[Serializable]
	public class Hersteller : IEquatable<Hersteller>
	{
		public Hersteller() { }

		public Hersteller(string p_ID, string p_Name)
		{
			ID = p_ID;
			Name = p_Name;
		}

		[XmlElement(ElementName = "ID")]
		public string ID { get; set; }

		[XmlElement(ElementName = "NAME")]
		public string Name { get; set; }

		public Hersteller Copy()
		{
			return new Hersteller(ID, Name);
		}

		public static bool Equals(Hersteller p_ObjA, Hersteller p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.ID == p_ObjB.ID && p_ObjA.Name == p_ObjB.Name;
		}

		public static bool operator ==(Hersteller p_ObjA, Hersteller p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Hersteller p_ObjA, Hersteller p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Hersteller); }

		public bool Equals(Hersteller other) { return Equals(this, other); }

		/// <summary>
		/// Only ID feeds the hash. This stays consistent because equal instances must share the ID,
		/// while entries with the same ID but different names just land in the same bucket.
		/// </summary>
		public override int GetHashCode() { return ID == null ? 0 : ID.GetHashCode(); }

		/// <summary>
		/// Can return null when no name is set.
		/// </summary>
		public override string ToString() { return Name; }
	}
}
