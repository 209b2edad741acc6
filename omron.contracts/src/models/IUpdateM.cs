/*
 * Holds a Can flag and an Update flag for Programm and for Datenbank, plus local and online
 * program Versions and installed versus available database counts.
 */
using System;

namespace omron.contracts.models
{
    public interface IUpdateM
    {
        Boolean CanUpdateProgramm     { get; set; }
        Boolean UpdateProgramm        { get; set; }
        Version ProgrammVersionLokal  { get; set; }
        Version ProgrammVersionOnline { get; set; }

        Boolean CanUpdateDatenbank     { get; set; }
        Boolean UpdateDatenbank        { get; set; }
        int     DatenbankenInstalliert { get; set; }
        int     DatenbankenVerfuegbar  { get; set; }
    }
}
