/*
 * Maps each sort kind to a Position. Clone builds a new dictionary through the copy constructor,
 * and getPosition reads an entry.
 */
using System;

using Galnelio.Common.Base;
using Galnelio.Typ;

namespace Galnelio.Artikel.Data
{
	[Serializable]
	public class SortierungsDictionary : Dictionary<Sortierart, Position>
	{
		public SortierungsDictionary()
			: base()
		{ }

		public SortierungsDictionary(SortierungsDictionary p_SortierungsList)
			: base(p_SortierungsList)
		{
		}

		public override object Clone()
		{
			return new SortierungsDictionary(this);
		}

		/// <summary>
		/// Returns null for a sort kind that has no entry, so callers must handle null.
		/// </summary>
		public Position getPosition(Sortierart p_Sortierart)
		{
			if (this.ContainsKey(p_Sortierart) == true)
			{
				return this[p_Sortierart];
			}
			return null;
		}
	}
}
