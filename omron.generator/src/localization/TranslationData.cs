/*
 * Exposes one translation key for data binding; Value asks TranslationManager for the key's text
 * on every read, so nothing is cached. Changing Key or switching language raises PropertyChanged
 * for Value, and bindings then read the new text.
 */
using System.ComponentModel;
using System.Linq.Expressions;
using omron.contracts.localization;

namespace omron.generator.localization
{
	public class TranslationData : INotifyPropertyChanged, ITranslationData
	{
		private string m_Key;

		public object Value
		{
			get { return TranslationManager.Instance.Translate(this.m_Key); }
		}

		public string Key
		{
			get { return this.m_Key; }
			set
			{
				// Both names are raised because Value depends on Key.
				this.m_Key = value;
				this.RaisePropertyChanged(() => this.Key);
				this.RaisePropertyChanged(() => this.Value);
			}
		}

		public TranslationData()
			: this(string.Empty)
		{

		}

		public TranslationData(string p_Key)
		{
			this.m_Key = p_Key;
		}

		private void TranslationManager_LanguageChanged()
		{
			this.RaisePropertyChanged(() => this.Value);
		}

		#region INotifyPropertyChanged Members
		private PropertyChangedEventHandler m_PropertyChanged;

		/// <summary>
		/// The instance listens for language switches only while this event has subscribers.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged
		{
			add
			{
				// Only the first non-null handler attaches to the static event, so several
				// subscribers share one registration.
				if (this.m_PropertyChanged == null && value != null)
					TranslationManager.LanguageChanged += new TranslationManager.LanguageChangedHandler(this.TranslationManager_LanguageChanged);
				this.m_PropertyChanged += value;
			}
			remove
			{
				this.m_PropertyChanged -= value;
				// Removing the last handler leaves the delegate null, which is the point at which
				// the static registration is dropped.
				if (this.m_PropertyChanged == null)
					TranslationManager.LanguageChanged -= new TranslationManager.LanguageChangedHandler(this.TranslationManager_LanguageChanged);
			}
		}

		protected virtual void RaisePropertyChanged(string p_PropertyName)
		{
			if (this.m_PropertyChanged != null)
				this.m_PropertyChanged(this, new PropertyChangedEventArgs(p_PropertyName));
		}

		protected virtual void RaisePropertyChanged<T>(Expression<System.Func<T>> p_PropertyExpression)
		{
			MemberExpression l_MemberExpression = p_PropertyExpression.Body as MemberExpression;
			// Reads the member name from a lambda such as () => this.Value, giving "Value".
			this.RaisePropertyChanged(l_MemberExpression.Member.Name);
		}
		#endregion
	}
}
