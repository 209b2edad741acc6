/*
 * Runs the Auslegung into a DataList and redoes one Verschaltung through VerschalteNach. It also
 * gets, sets or updates the held DataList, and SetLoading takes a Boolean flag.
 */
using omron.contracts.models;
using System;
using Galnelio.Auslegung.Kombination;

namespace omron.contracts.services
{
    public interface IAuslegungsService
    {
        DataList         StarteAuslegung();
        IVerschaltungM VerschalteNach(IVerschaltungM p_VerschaltungM);
        void               SetLoading(Boolean p_Loading);
        DataList GetKombination();
        void             SetKombination(DataList p_Kombination);
        void                   SetVerschaltungInKombination(IVerschaltungM p_VerschaltungM);
    }
}
