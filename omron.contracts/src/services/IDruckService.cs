/*
 * Prints as set by an IDruckKonfiguration and looks up a standort by id, returning IStandortM and
 * IRohdatenM inside an IAntwortObjekt.
 */
using System;
using omron.contracts.antwort;
using omron.contracts.druck;
using omron.contracts.models;

namespace omron.contracts.services
{
    public interface IDruckService
    {
        void Drucken(IDruckKonfiguration p_Konfiguration);

        IAntwortObjekt<Tuple<IStandortM, IRohdatenM>> GetStandort(string p_StandortId);
    }
}
