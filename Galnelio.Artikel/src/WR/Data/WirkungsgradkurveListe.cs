/*
 * A serializable list of efficiency curves. Clone builds a new list through the copy constructor.
 */
using System;

using Galnelio.Common.Base;

namespace Galnelio.Artikel.WR.Data
{
	[Serializable]
	public class WirkungsgradkurveListe : List<Wirkungsgradkurve>
	{
		public WirkungsgradkurveListe()
			: base()
		{
		}

		public WirkungsgradkurveListe(WirkungsgradkurveListe p_WirkungsgradkurveListe)
			: base(p_WirkungsgradkurveListe)
		{ }

		public override object Clone()
		{
			return new WirkungsgradkurveListe(this);
		}
	}
}
