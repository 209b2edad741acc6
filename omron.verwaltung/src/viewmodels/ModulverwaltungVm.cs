/*
 * View model for module management that keeps its service and calls GetModel once in the
 * constructor without storing the result; the event aggregator parameter is accepted but not kept.
 */
#region

using System.Diagnostics.CodeAnalysis;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;

#endregion

namespace omron.verwaltung.viewmodels
{
    internal class ModulverwaltungVm : NotificationObject, IModulverwaltungVm
    {
        private readonly IModulverwaltungService m_DataService;

        public ModulverwaltungVm(IModulverwaltungService p_DataService, IEventAggregator p_EventAggregator)
        {
            m_DataService = p_DataService;
            m_DataService.GetModel();
        }
    }
}
