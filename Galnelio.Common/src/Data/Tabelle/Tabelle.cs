using System;

namespace Galnelio.Common.Data.Tabelle
{
	/// <summary>
	/// Wertetabelle (Spannweiten, Kragarmlängen, Statikwerte) eines Artikels.
	/// </summary>
	[Serializable]
	public class Tabelle
	{
		public Tabelle() { }
	}
}
