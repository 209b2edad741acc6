/*
 * Stores an image path and compares images by that path with ordinal, case-sensitive string
 * equality; == is not overloaded, so it still compares references.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Verweis auf das Bild eines Artikels.
	/// </summary>
	[Serializable]
	public class Bild
	{
		public Bild() { }

		public Bild(string p_Pfad)
		{
			Pfad = p_Pfad;
		}

		[XmlElement(ElementName = "PFAD")]
		public string Pfad { get; set; }

		public override bool Equals(object obj)
		{
			Bild anderes = obj as Bild;
			return anderes != null && anderes.Pfad == Pfad;
		}

		public override int GetHashCode() { return Pfad == null ? 0 : Pfad.GetHashCode(); }
	}
}
