/*
 * Wraps an IHerstellerM resolved from the Unity container and exposes its Id and Name for binding.
 * The getters return empty strings when no model is held, and the setters raise change
 * notification only when the new value differs.
 */
using System;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.generator.viewmodels
{
    public class HerstellerVm : NotificationObject, IHerstellerVm
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IHerstellerM m_Model;

        public String Id
        {
            get
            {
                if(m_Model != null)
                {
                    return m_Model.Id;
                }
                return String.Empty;
            }
            set
            {
                // String.Equals compares ordinally, so a change of letter case alone counts as a
                // change and is notified.
                if (!String.Equals(m_Model.Id, value))
                {
                    m_Model.Id = value;
                    RaisePropertyChanged(() => Id);
                }
            }
        }

        public String Name
        {
            get
            {
                if (m_Model != null)
                {
                    return m_Model.Name;
                }
                return String.Empty;
            }
            set
            {
                if (!String.Equals(m_Model.Name, value))
                {
                    m_Model.Name = value;
                    RaisePropertyChanged(() => Name);
                }
            }
        }

        public HerstellerVm(IUnityContainer p_UnityContainer)
        {
            m_UnityContainer = p_UnityContainer;
            // Each instance resolves its own model here; whether that is a new object depends on
            // how the container registers IHerstellerM.
            m_Model = m_UnityContainer.Resolve<IHerstellerM>();
        }
    }
}
