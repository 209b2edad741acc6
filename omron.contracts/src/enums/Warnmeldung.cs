/*
 * Declares eleven warning values numbered by default from 0, so KeineAuslegungMoeglich is 0 and
 * GeneratoranwahlGesperrt is 10.
 */
namespace omron.contracts.enums
{
    /// <summary>
    /// Warnings shown in the user interface.
    /// </summary>
    public enum Warnmeldung
    {
        KeineAuslegungMoeglich,
        VerschaltungFehlerhaft,
        VerschaltungOptimal,
        DuennschichtModul,
        Message,
        Betriebsbereichsverletzug,
        /// <summary>
        /// Ok has value 6, not 0, so a default Warnmeldung is KeineAuslegungMoeglich.
        /// </summary>
        Ok,
        ZelltypUnzulaessig,
        GeneratorMitFalscherZelltechnologieAusgewaehlt,
        WartungRegler,
        GeneratoranwahlGesperrt
    }
}
