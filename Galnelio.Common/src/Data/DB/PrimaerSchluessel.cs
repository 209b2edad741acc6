/*
 * Defines two primary-key types, one integer and one string, and compares each by value so that a
 * reference to a database object can be matched by its key. Each type is serialized as the text of
 * its XML element. Equality only holds between keys of the same type: the object overload casts
 * with as, so PrimaerSchluesselInteger(5) and PrimaerSchluesselString("5") differ.
 */
using System;
using System.Xml.Serialization;
using Galnelio.Common.Interface;

namespace Galnelio.Common.Data.DB
{
	/// <summary>
	/// Ganzzahliger Primärschlüssel, als Text des Elements geschrieben.
	/// </summary>
	[Serializable]
	public class PrimaerSchluesselInteger : IPrimaerschluessel
	{
		public PrimaerSchluesselInteger() { }

		public PrimaerSchluesselInteger(int p_Wert)
		{
			Wert = p_Wert;
		}

		[XmlText]
		public int Wert { get; set; }

		public static bool Equals(PrimaerSchluesselInteger p_ObjA, PrimaerSchluesselInteger p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Wert == p_ObjB.Wert;
		}

		public static bool operator ==(PrimaerSchluesselInteger p_ObjA, PrimaerSchluesselInteger p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(PrimaerSchluesselInteger p_ObjA, PrimaerSchluesselInteger p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as PrimaerSchluesselInteger); }

		/// <summary>
		/// The integer is its own hash, so equal keys hash alike.
		/// </summary>
		public override int GetHashCode() { return Wert; }

		public override string ToString() { return Wert.ToString(); }
	}

	/// <summary>
	/// Primärschlüssel aus Text, als Text des Elements geschrieben.
	/// </summary>
	[Serializable]
	public class PrimaerSchluesselString : IPrimaerschluessel
	{
		/// <summary>
		/// Starts with an empty string rather than null, so a fresh key compares, hashes and prints
		/// as empty text.
		/// </summary>
		public PrimaerSchluesselString()
		{
			Wert = string.Empty;
		}

		public PrimaerSchluesselString(string p_Wert)
		{
			Wert = p_Wert;
		}

		[XmlText]
		public string Wert { get; set; }

		public static bool Equals(PrimaerSchluesselString p_ObjA, PrimaerSchluesselString p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Ordinal, case-sensitive comparison: "A1" and "a1" are different keys.
			return p_ObjA.Wert == p_ObjB.Wert;
		}

		public static bool operator ==(PrimaerSchluesselString p_ObjA, PrimaerSchluesselString p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(PrimaerSchluesselString p_ObjA, PrimaerSchluesselString p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as PrimaerSchluesselString); }

		public override int GetHashCode() { return Wert == null ? 0 : Wert.GetHashCode(); }

		/// <summary>
		/// Returns null when Wert was set to null.
		/// </summary>
		public override string ToString() { return Wert; }
	}
}
