using System;
using System.Collections.Generic;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein Text in mehreren Sprachen. Fehlt die gewünschte Kultur, wird der Text derselben Sprache,
	/// sonst der erste vorhandene Text geliefert; ohne Einträge ein leerer Text.
	/// </summary>
	[Serializable]
	public class MehrsprachlicherText : Base.Dictionary<CultureInfo, string>
	{
		public MehrsprachlicherText() { }

		public MehrsprachlicherText(MehrsprachlicherText p_Text)
			: base(p_Text)
		{ }

		public new string this[CultureInfo p_Kultur]
		{
			get { return getText(p_Kultur); }
			set { Liste[p_Kultur] = value; }
		}

		/// <summary>
		/// Der Text in der aktuellen Oberflächenkultur.
		/// </summary>
		public string getText()
		{
			return getText(new CultureInfo());
		}

		public string getText(CultureInfo p_Kultur)
		{
			string text;
			if (p_Kultur != null && Liste.TryGetValue(p_Kultur, out text))
			{
				return text;
			}
			string ersterText = null;
			foreach (KeyValuePair<CultureInfo, string> eintrag in Liste)
			{
				if (p_Kultur != null && string.Equals(eintrag.Key.Sprache, p_Kultur.Sprache, StringComparison.OrdinalIgnoreCase))
				{
					return eintrag.Value;
				}
				if (ersterText == null)
				{
					ersterText = eintrag.Value;
				}
			}
			return ersterText ?? string.Empty;
		}

		public override object Clone()
		{
			return new MehrsprachlicherText(this);
		}

		public override string ToString()
		{
			return getText();
		}
	}
}
