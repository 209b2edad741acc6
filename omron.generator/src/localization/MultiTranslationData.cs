/*
 * Joins the translations of several semicolon-separated keys into one display string, using the
 * separator passed in. The instance subscribes to TranslationManager.LanguageChanged when built
 * and answers each change by raising PropertyChanged for Value, whose getter then retranslates
 * every key.
 */
using System.ComponentModel;
using System.Linq.Expressions;

namespace omron.generator.localization
{
	public class MultiTranslationData : INotifyPropertyChanged
	{
		private string m_Keys;
		private string m_Seperator;

		public object Value
		{
			get
			{
				string l_ReturnValue = string.Empty;
				// Keys "A;B" with separator "/" translating to "Open" and "File" give "Open /
				// File", since the format puts a space on each side of the separator.
				string[] l_Keys = this.m_Keys.Split(new char[] { ';' });

				foreach (object l_Key in l_Keys)
				{
					if (!(l_Key is string))
						return string.Empty;

					object l_Value = TranslationManager.Instance.Translate(l_Key.ToString());

					// One key whose translation isn't a string empties the whole result rather
					// than leaving a gap.
					if (!(l_Value is string))
						return string.Empty;

					l_ReturnValue = string.IsNullOrEmpty(l_ReturnValue) ? l_Value.ToString() : string.Format("{0} {1} {2}", l_ReturnValue, this.m_Seperator, l_Value);
				}

				return l_ReturnValue;
			}
		}

		public MultiTranslationData(string p_Keys, string p_Seperator)
		{
			this.m_Keys = p_Keys;
			this.m_Seperator = p_Seperator;
			TranslationManager.LanguageChanged += new TranslationManager.LanguageChangedHandler(this.TranslationManager_LanguageChanged);
		}



		private void TranslationManager_LanguageChanged()
		{
			this.RaisePropertyChanged(() => this.Value);
		}

		#region INotifyPropertyChanged Members
		public event PropertyChangedEventHandler PropertyChanged;

		protected virtual void RaisePropertyChanged(string p_PropertyName)
		{
			if (this.PropertyChanged != null)
				this.PropertyChanged(this, new PropertyChangedEventArgs(p_PropertyName));
		}

		protected virtual void RaisePropertyChanged<T>(Expression<System.Func<T>> p_PropertyExpression)
		{
			MemberExpression l_MemberExpression = p_PropertyExpression.Body as MemberExpression;
			this.RaisePropertyChanged(l_MemberExpression.Member.Name);
		}
		#endregion
	}
}
