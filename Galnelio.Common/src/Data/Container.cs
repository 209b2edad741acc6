using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein frei benannter Zusatzwert eines Artikels (Schlüssel im ContainerDictionary),
	/// z. B. ein Datenblatt-Link oder ein Grenzwert.
	/// </summary>
	[Serializable]
	public class Container
	{
		public Container() { }

		public Container(object p_Value)
		{
			Value = p_Value;
		}

		[XmlElement(ElementName = "VALUE")]
		public object Value { get; set; }

		public override bool Equals(object obj)
		{
			Container anderer = obj as Container;
			return anderer != null && Object.Equals(anderer.Value, Value);
		}

		public override int GetHashCode() { return Value == null ? 0 : Value.GetHashCode(); }
	}
}
