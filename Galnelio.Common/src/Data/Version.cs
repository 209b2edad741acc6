/*
 * Records only whether an article is discontinued and compares two records by that flag, so every
 * instance equals either Version(true) or Version(false). Inside this namespace the name Version
 * resolves to this class, not to System.Version.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Versionsstand eines Artikels; abgekündigte Artikel werden nicht mehr angeboten.
	/// </summary>
	[Serializable]
	public class Version
	{
		public Version() { }

		public Version(bool p_Abgekuendigt)
		{
			Abgekuendigt = p_Abgekuendigt;
		}

		[XmlElement(ElementName = "ABGEKUENDIGT")]
		public bool Abgekuendigt { get; set; }

		public Version Copy()
		{
			return new Version(Abgekuendigt);
		}

		public static bool Equals(Version p_ObjA, Version p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Abgekuendigt == p_ObjB.Abgekuendigt;
		}

		public static bool operator ==(Version p_ObjA, Version p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Version p_ObjA, Version p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Version); }

		/// <summary>
		/// With a bool hash there are only two hash values across all instances.
		/// </summary>
		public override int GetHashCode() { return Abgekuendigt.GetHashCode(); }
	}
}
