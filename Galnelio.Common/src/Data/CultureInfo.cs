using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Schlüssel für Sprache bzw. Land (z. B. "de-DE" oder eine Länderkennung). Zwei Instanzen
	/// sind gleich, wenn ihre Namen ohne Beachtung der Groß-/Kleinschreibung übereinstimmen.
	/// </summary>
	[Serializable]
	public class CultureInfo : IEquatable<CultureInfo>
	{
		/// <summary>
		/// Die aktuelle Oberflächenkultur des Programms.
		/// </summary>
		public CultureInfo()
			: this(System.Threading.Thread.CurrentThread.CurrentUICulture.Name)
		{ }

		public CultureInfo(string p_Name)
		{
			Name = p_Name ?? string.Empty;
		}

		[XmlAttribute(AttributeName = "NAME")]
		public string Name { get; set; }

		/// <summary>
		/// Die Sprache ohne Land, z. B. "de" für "de-DE".
		/// </summary>
		public string Sprache
		{
			get
			{
				string name = Name ?? string.Empty;
				int strich = name.IndexOf('-');
				return strich < 0 ? name : name.Substring(0, strich);
			}
		}

		public static bool Equals(CultureInfo p_ObjA, CultureInfo p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return string.Equals(p_ObjA.Name ?? string.Empty, p_ObjB.Name ?? string.Empty, StringComparison.OrdinalIgnoreCase);
		}

		public static bool operator ==(CultureInfo p_ObjA, CultureInfo p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(CultureInfo p_ObjA, CultureInfo p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as CultureInfo); }

		public bool Equals(CultureInfo other) { return Equals(this, other); }

		public override int GetHashCode()
		{
			return StringComparer.OrdinalIgnoreCase.GetHashCode(Name ?? string.Empty);
		}

		public override string ToString()
		{
			return Name;
		}
	}
}
