/*
 * Distinguishes the two update kinds, Datenbank and Programm, that the update events carry.
 */
namespace omron.contracts.enums
{
    public enum UpdateKategorie
    {
        Datenbank,
        Programm,
    }
}
