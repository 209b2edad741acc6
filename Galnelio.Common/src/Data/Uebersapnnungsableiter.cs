/*
 * Names a surge protector by its designation and treats two instances as equal when the
 * designations match ordinally and case-sensitively; == stays a reference comparison because it is
 * not overloaded.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Überspannungsableiter eines Verteilers, angegeben durch seine Bezeichnung.
	/// </summary>
	[Serializable]
	public class Uebersapnnungsableiter
	{
		public Uebersapnnungsableiter() { }

		public Uebersapnnungsableiter(string p_Bezeichnung)
		{
			Bezeichnung = p_Bezeichnung;
		}

		[XmlElement(ElementName = "BEZEICHNUNG")]
		public string Bezeichnung { get; set; }

		public override bool Equals(object obj)
		{
			Uebersapnnungsableiter anderer = obj as Uebersapnnungsableiter;
			return anderer != null && anderer.Bezeichnung == Bezeichnung;
		}

		public override int GetHashCode() { return Bezeichnung == null ? 0 : Bezeichnung.GetHashCode(); }
	}
}
