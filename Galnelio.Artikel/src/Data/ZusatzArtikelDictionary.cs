/*
 * Maps additional articles to a double value per article. Clone builds a new dictionary from this
 * one through the copy constructor.
 */
using System;

using Galnelio.Common.Base;
using Galnelio.Artikel.Data;

namespace Galnelio.Artikel.Data
{
	[Serializable]
	public class ZusatzArtikelDictionary : Dictionary<BasisArtikel, double>
	{
		public ZusatzArtikelDictionary()
			: base()
		{ }

		public ZusatzArtikelDictionary(ZusatzArtikelDictionary p_ZusatzArtikelList)
			: base(p_ZusatzArtikelList)
		{
		}

		public override object Clone()
		{
			return new ZusatzArtikelDictionary(this);
		}
	}
}
