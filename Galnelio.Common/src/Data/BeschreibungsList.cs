using System;
using Galnelio.Typ;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Die Texte eines Artikels je Beschreibungsart (Bezeichnung, Beschreibung …).
	/// </summary>
	[Serializable]
	public class BeschreibungsList : Base.Dictionary<Beschreibungsart, MehrsprachlicherText>
	{
		public BeschreibungsList() { }

		public BeschreibungsList(BeschreibungsList p_BeschreibungsList)
			: base(p_BeschreibungsList)
		{ }

		public override object Clone()
		{
			return new BeschreibungsList(this);
		}
	}
}
