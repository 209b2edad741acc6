using Galnelio.WetterdatenSynthese.enums;
using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;

namespace Galnelio.WetterdatenSynthese.Interface
{
    /// <summary>
    /// Definition des Wetterdatenservice.
    /// </summary>
    public interface IWetterdatenSyntheseService
    {
        /// <summary>
        /// Die Rückgabe.
        /// </summary>
        IRueckgabe Rueckgabe { get; }

        /// <summary>
        /// Die Rückgabe.
        /// </summary>
        /// <param name="p_Rueckgabe">Die Rückgabe.</param>
        void Inject(IRueckgabe p_Rueckgabe);

        /// <summary>
        /// Kalkulation der Einstrahlungsdatenwerte.
        /// </summary>
        /// <param name="p_Uebergabe">Die Übergabe.</param>
        /// <param name="p_EinstrahlungsdatenAufloesung">Die gewünschte Aufloesung der Einstrahlung.</param>
        /// <param name="p_EinstrahlungsdatenDarstellung">Die Darstellung der Einstrahlung.</param>
        void CalcEinstrahlung(
            IUebergabe p_Uebergabe,
            EinstrahlungsdatenAufloesung p_EinstrahlungsdatenAufloesung,
            EinstrahlungsdatenDarstellung p_EinstrahlungsdatenDarstellung);

        /// <summary>
        /// Berechnung der Jahreseinstrahlungssumme.
        /// </summary>
        /// <param name="p_Uebergabe">Die daten.</param>
        /// <param name="p_EinstrahlungsdatenDarstellung">Die Darstellung.</param>
        /// <returns>Das Ergebnis.</returns>
        double GetJahresSummeEinstrahlung(IUebergabe p_Uebergabe, EinstrahlungsdatenDarstellung p_EinstrahlungsdatenDarstellung);

        /// <summary>
        /// Verteilt auf die Jahresstundenzeitschritte die Monate.
        /// </summary>
        /// <param name="p_JahresStundenZeitschritte">Die Jahreszeitschrittwerte.</param>
        /// <returns>Die Jahreszeitschritte unterteilt in Monate.</returns>
        double[] VerteileJahresStundenZeitschritteAufMonate(double[] p_JahresStundenZeitschritte);

        /// <summary>
        /// Mittelwert der Abweichung der aktuellen Einstrahlung zur optimalen Einstrahlung
        /// </summary>
        /// <param name="p_Uebergabe">Die Einstrahlungsdatenwerte.</param>
        /// <param name="p_NeigungOptimum">Die Neigung des Optimums.</param>
        /// <param name="p_AusrichtungOptimum">Die Austrichtung des Optimums.</param>
        /// <param name="p_Neiung">Die aktuelle Neigung.</param>
        /// <param name="p_Ausrichtung">Die aktuelle Ausrichtung.</param>
        /// <returns>Die Abweichung vom Optimum.</returns>
        double AbweichungVomOptimum(
            IZeitschritteUebergabe p_Uebergabe,
            double p_NeigungOptimum,
            double p_AusrichtungOptimum,
            double p_Neiung,
            double p_Ausrichtung);

        /// <summary>
        /// Berechnung der täglichen durchschnittlichen Temperatur.
        /// </summary>
        /// <param name="p_Uebergabe">Die Temperaturen in Zeitschritten.</param>
        /// <returns>Die durchschnittlichen Temperatur pro Tag.</returns>
        double TaeglicheDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe);

        /// <summary>
        /// Berechnung der maximalen Tagestemperatur.
        /// </summary>
        /// <param name="p_Uebergabe">Die Temperaturen in Zeitschritten.</param>
        /// <returns>Die Maximaltemperatur pro Tag.</returns>
        double TaeglicheMaxDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe);

        /// <summary>
        /// Berechnung der minimalen Tagestemperatur.
        /// </summary>
        /// <param name="p_Uebergabe">Die Temperaturen in Zeitschritten.</param>
        /// <returns>Die Minimaltemperatur pro Tag.</returns>
        double TaeglicheMinDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe);

        /// <summary>
        /// Verdichte die Werte auf Zeitschritte von 15 Minuten.
        /// </summary>
        /// <param name="p_ZeitschritteUebergabe">Die Zeitschritte für den Vorgang.</param>
        void GetZeitschritteFuenfZehnMinuten(IZeitschritteUebergabe p_ZeitschritteUebergabe);

        /// <summary>
        /// Verdichte die Werte auf Zeitschritte von einer Stunde.
        /// </summary>
        /// <param name="p_ZeitschritteUebergabe">Die Zeitschritte für den Vorgang.</param>
        void GetZeitschritteStunden(IZeitschritteUebergabe p_ZeitschritteUebergabe);
    }

}
