/*
 * Holds the update state for program and database: whether an update is possible and chosen, local
 * and online program versions, and counts of installed and available databases.
 */
using System;
using omron.contracts.models;

namespace omron.update.models {
    /// <summary>
    /// Stand des Programm- und Datenbankupdates, lokal gegen online.
    /// </summary>
    public class UpdateM : IUpdateM {
        public Boolean CanUpdateProgramm { get; set; }
        public Boolean UpdateProgramm { get; set; }
        public Version ProgrammVersionLokal { get; set; }
        public Version ProgrammVersionOnline { get; set; }

        public Boolean CanUpdateDatenbank { get; set; }
        public Boolean UpdateDatenbank { get; set; }
        public int DatenbankenInstalliert { get; set; }
        public int DatenbankenVerfuegbar { get; set; }
    }
}
