/*
 * Exposes a cos phi kind for binding, shown as the sign label "(+)" for Ind and "(-)" for any
 * other value.
 */
using System.Globalization;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.viewmodels;

namespace omron.generator.viewmodels
{
	public class CosPhiArtVm : NotificationObject, ICosPhiArtVm
	{
		private CosPhiArt m_Art;


		public CosPhiArt Art
		{
			get
			{
				return m_Art;
			}

			set
			{
				m_Art = value;
				// Name depends on Art, so bindings to Name refresh here as well.
				RaisePropertyChanged(() => Art);
				RaisePropertyChanged(() => Name);
			}
		}

		public string Name
		{
			get
			{
				return m_Art == CosPhiArt.Ind ? "(+)" : "(-)";
			}
		}

		public CosPhiArtVm(IEventAggregator p_EventAggregator)
		{
			// Name does not use the culture, but raising it on a language change makes bound views
			// read it again.
			p_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
		}

		private void OnSpracheChanged(CultureInfo p_CultureInfo)
		{
			RaisePropertyChanged(() => Name);
		}
	}
}
