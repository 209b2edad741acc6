/*
 * Wraps a System.Collections.Generic.Dictionary in a keyed table that compares by content and
 * writes itself to XML as a flat run of ITEM elements, each holding a KEY and a VALUE. Reading and
 * writing use two XmlSerializer instances, one for K and one for V. Each is created on first use
 * and kept in a static field, which C# keeps separately for every closed type such as
 * Dictionary<string, Container>. ReadXml rebuilds the inner table from scratch.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Galnelio.Common.Base
{
	/// <summary>
	/// Basis aller Artikel-Dictionaries. Die Einträge liegen in <see cref="Liste"/>; als XML wird
	/// jeder Eintrag als &lt;ITEM&gt;&lt;KEY&gt;…&lt;/KEY&gt;&lt;VALUE&gt;…&lt;/VALUE&gt;&lt;/ITEM&gt; geschrieben.
	/// Zwei Dictionaries sind gleich, wenn sie dieselben Schlüssel mit gleichen Werten enthalten.
	/// </summary>
	[Serializable]
	public class Dictionary<K, V> : IEnumerable<KeyValuePair<K, V>>, IXmlSerializable, ICloneable
	{
		private const string ITEM = "ITEM";
		private const string KEY = "KEY";
		private const string VALUE = "VALUE";

		private static XmlSerializer s_KeySerializer;
		private static XmlSerializer s_ValueSerializer;

		private System.Collections.Generic.Dictionary<K, V> m_Liste = new System.Collections.Generic.Dictionary<K, V>();

		public Dictionary() { }

		/// <summary>
		/// Kopierkonstruktor: neue Tabelle mit denselben Schlüsseln und Werten (die Werte werden nicht kopiert).
		/// </summary>
		public Dictionary(Dictionary<K, V> p_Dictionary)
		{
			if (p_Dictionary != null)
			{
				// Only the table is new. Keys and values are the same instances as in the source,
				// so a change to a value object shows in both tables.
				m_Liste = new System.Collections.Generic.Dictionary<K, V>(p_Dictionary.m_Liste);
			}
		}

		/// <summary>
		/// Die innere Tabelle.
		/// </summary>
		[XmlIgnore]
		public System.Collections.Generic.Dictionary<K, V> Liste
		{
			get { return m_Liste; }
		}

		public V this[K p_Key]
		{
			// A missing key throws KeyNotFoundException from the inner table, while the setter
			// adds or overwrites.
			get { return m_Liste[p_Key]; }
			set { m_Liste[p_Key] = value; }
		}

		public int Count
		{
			get { return m_Liste.Count; }
		}

		public void Add(K p_Key, V p_Value)
		{
			// A duplicate key throws ArgumentException.
			m_Liste.Add(p_Key, p_Value);
		}

		public bool ContainsKey(K p_Key)
		{
			return m_Liste.ContainsKey(p_Key);
		}

		public virtual object Clone()
		{
			// Builds a base Dictionary<K, V> even when called on a derived class, unless that
			// class overrides this method.
			return new Dictionary<K, V>(this);
		}

		#region Gleichheit
		public static bool Equals(Dictionary<K, V> p_ObjA, Dictionary<K, V> p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// With equal counts and unique keys, finding every key of A in B with an equal value
			// also covers every key of B. For example, {x:1} against {x:2} passes the count test
			// and then fails on the value.
			if (p_ObjA.Count != p_ObjB.Count) return false;
			foreach (KeyValuePair<K, V> eintrag in p_ObjA.m_Liste)
			{
				V wertB;
				if (!p_ObjB.m_Liste.TryGetValue(eintrag.Key, out wertB)) return false;
				if (!Object.Equals(eintrag.Value, wertB)) return false;
			}
			return true;
		}

		public static bool operator ==(Dictionary<K, V> p_ObjA, Dictionary<K, V> p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		public static bool operator !=(Dictionary<K, V> p_ObjA, Dictionary<K, V> p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}

		public override bool Equals(object obj)
		{
			return Equals(this, obj as Dictionary<K, V>);
		}

		public override int GetHashCode()
		{
			// Equal tables always have equal counts, so the count is a valid, if coarse, hash.
			return Count;
		}
		#endregion

		#region IEnumerable
		public IEnumerator<KeyValuePair<K, V>> GetEnumerator()
		{
			return m_Liste.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return m_Liste.GetEnumerator();
		}
		#endregion

		#region IXmlSerializable
		private static XmlSerializer KeySerializer
		{
			get { return s_KeySerializer ?? (s_KeySerializer = new XmlSerializer(typeof(K))); }
		}

		private static XmlSerializer ValueSerializer
		{
			get { return s_ValueSerializer ?? (s_ValueSerializer = new XmlSerializer(typeof(V))); }
		}

		public XmlSchema GetSchema()
		{
			return null;
		}

		public void ReadXml(XmlReader p_Reader)
		{
			m_Liste.Clear();
			// IsEmptyElement must be read before ReadStartElement moves past the start tag. An
			// empty wrapper has no end tag, so the early return avoids a ReadEndElement that would
			// fail.
			bool leer = p_Reader.IsEmptyElement;
			p_Reader.ReadStartElement();
			if (leer) return;
			// MoveToContent skips whitespace, and the loop stops at the wrapper's end tag.
			while (p_Reader.MoveToContent() == XmlNodeType.Element)
			{
				p_Reader.ReadStartElement(ITEM);
				p_Reader.ReadStartElement(KEY);
				K key = (K)KeySerializer.Deserialize(p_Reader);
				p_Reader.ReadEndElement();
				p_Reader.ReadStartElement(VALUE);
				V value = (V)ValueSerializer.Deserialize(p_Reader);
				p_Reader.ReadEndElement();
				p_Reader.ReadEndElement();
				// A key that appears twice in the XML makes Add throw.
				m_Liste.Add(key, value);
			}
			p_Reader.ReadEndElement();
		}

		public void WriteXml(XmlWriter p_Writer)
		{
			XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
			// Mapping the empty prefix to the empty namespace keeps the nested serializers from
			// adding xsi and xsd declarations to every key and value.
			ns.Add(string.Empty, string.Empty);
			foreach (KeyValuePair<K, V> eintrag in m_Liste)
			{
				p_Writer.WriteStartElement(ITEM);
				p_Writer.WriteStartElement(KEY);
				KeySerializer.Serialize(p_Writer, eintrag.Key, ns);
				p_Writer.WriteEndElement();
				p_Writer.WriteStartElement(VALUE);
				ValueSerializer.Serialize(p_Writer, eintrag.Value, ns);
				p_Writer.WriteEndElement();
				p_Writer.WriteEndElement();
			}
		}
		#endregion
	}
}
