/*
 * Produces synthetic irradiance and temperature series by passing input objects to the static
 * Zeitschritte and Haeufigkeiten helpers, which work on one shared result object held by the
 * service. Inject must be called first, because every path that calculates or reads results checks
 * that the result object is set and throws otherwise. CalcEinstrahlung chooses a helper from the
 * resolution and representation, then hands the result object to it. AbweichungVomOptimum and the
 * three temperature methods run an hourly time-step calculation and then read the
 * GesamtSchiefeEbende and Temperatur arrays back from the result object.
 */
using System;
using Galnelio.WetterdatenSynthese.Interface;
using Galnelio.WetterdatenSynthese.exception;
using Galnelio.WetterdatenSynthese.enums;
using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;

namespace Galnelio.WetterdatenSynthese
{
    /// <summary>
    /// The result object is cast to IZeitschritteRueckgabe or IHaeufigkeitenRueckgabe depending on
    /// the mode, so the injected instance must implement whichever interface the chosen calculation
    /// needs.
    /// </summary>
    public class WetterdatenSyntheseService : IWetterdatenSyntheseService
    {
        #region Felder

        /// <summary>
        /// Null until Inject is called; calculations write into it, and the public GetZeitschritte
        /// methods may replace it with the helper's return value.
        /// </summary>
        private IRueckgabe m_Rueckgabe;

        #endregion

        #region Properties

        public IRueckgabe Rueckgabe
        {
            get { return this.m_Rueckgabe; }
        }

        #endregion

        #region Methoden

        /// <summary>
        /// Must be called before any calculation; the same instance is then reused and overwritten
        /// by every later call.
        /// </summary>
        public void Inject(IRueckgabe p_Rueckgabe)
        {
            this.m_Rueckgabe = p_Rueckgabe;
        }

        /// <summary>
        /// Enum values not handled by either switch fall through silently and nothing is
        /// calculated. The explicit casts throw InvalidCastException if p_Uebergabe lacks the
        /// interface needed for the chosen representation. The injection check happens inside the
        /// private helpers, not here.
        /// </summary>
        public void CalcEinstrahlung(IUebergabe p_Uebergabe, EinstrahlungsdatenAufloesung p_EinstrahlungsdatenAufloesung, EinstrahlungsdatenDarstellung p_EinstrahlungsdatenDarstellung)
        {
            switch (p_EinstrahlungsdatenAufloesung)
            { 
                case EinstrahlungsdatenAufloesung.Minuten:
                    switch (p_EinstrahlungsdatenDarstellung)
                    {
                        case EinstrahlungsdatenDarstellung.Haeufigkeit:
                            this.GetHaufigkeitenDerEinstrahlungInMinutenMittelwerten((IHaeufigkeitenUebergabe)p_Uebergabe);
                            break;
                        case EinstrahlungsdatenDarstellung.Zeitschritte:
                            this.GetZeitschritteDerEinstrahlungInMinutenMittelwerten((IZeitschritteUebergabe)p_Uebergabe);
                            break;
                    }
                    break;
                case EinstrahlungsdatenAufloesung.Stunden:
                    switch (p_EinstrahlungsdatenDarstellung)
                    {
                        case EinstrahlungsdatenDarstellung.Haeufigkeit:
                            this.GetHaufigkeitenDerEinstrahlungInStundenMittelwerten((IHaeufigkeitenUebergabe)p_Uebergabe);
                            break;
                        case EinstrahlungsdatenDarstellung.Zeitschritte:
                            this.GetZeitschritteDerEinstrahlungInStundenMittelwerten((IZeitschritteUebergabe)p_Uebergabe);
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Only Zeitschritte is supported; Haeufigkeit and any other value throw
        /// NotSupportedException. The hourly calculation fills the shared result object, and
        /// GetJahreSumme then totals that same object.
        /// </summary>
        public double GetJahresSummeEinstrahlung(IUebergabe p_Uebergabe, EinstrahlungsdatenDarstellung p_EinstrahlungsdatenDarstellung)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
            switch (p_EinstrahlungsdatenDarstellung)
            {
                case EinstrahlungsdatenDarstellung.Zeitschritte:
                    Zeitschritte.GetZeitschritteStunden((IZeitschritteRueckgabe)m_Rueckgabe, (IZeitschritteUebergabe)p_Uebergabe);
                    break;
                case EinstrahlungsdatenDarstellung.Haeufigkeit:
                    throw new NotSupportedException();
                default:
                    throw new NotSupportedException();
            }
            return Zeitschritte.GetJahreSumme((IZeitschritteRueckgabe)m_Rueckgabe);
        }

        /// <summary>
        /// Pure pass-through that does not touch the result object, so it works without Inject.
        /// </summary>
        public double[] VerteileJahresStundenZeitschritteAufMonate(double[] p_JahresStundenZeitschritte)
        {
            return Functions.VerteileJahresStundenZeitschritteAufMonate(p_JahresStundenZeitschritte);
        }

        /// <summary>
        /// Returns 1 minus the ratio of actual to optimum annual irradiance. Example: an optimum
        /// sum of 1200 and an actual sum of 1080 give a ratio of 0.9 and a return of 0.1. The
        /// result is negative if the actual orientation beats the given optimum. This method
        /// changes p_Uebergabe, which keeps p_Ausrichtung and p_Neiung afterwards.
        /// </summary>
        public double AbweichungVomOptimum(IZeitschritteUebergabe p_Uebergabe, double p_NeigungOptimum, double p_AusrichtungOptimum, double p_Neiung, double p_Ausrichtung)
        {
            double JahresEinstrahlungFuerOptimum = 0.0;
            double JahresEinstrahlungFuerNeigungUndAusrichtung = 0.0;
            double verhaeltnis = 0.0;
            double[] zeitschritte;
            double[] zeitschritteModul;

            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }

            // The optimum run must come first and be summed before the second run, because both
            // runs write into the same result object.
            p_Uebergabe.ZeitschritteParameter.Ausrichtung = p_AusrichtungOptimum;
            p_Uebergabe.ZeitschritteParameter.Neigung = p_NeigungOptimum;
            CalcEinstrahlung(p_Uebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);

            // The sum is taken right away, so it does not matter whether the second run replaces
            // this array or writes into it again.
            zeitschritte = ((IZeitschritteRueckgabe)m_Rueckgabe).GesamtSchiefeEbende;
            for (int i = 0; i < zeitschritte.Length; i++)
            {
                JahresEinstrahlungFuerOptimum += zeitschritte[i];
            }

            p_Uebergabe.ZeitschritteParameter.Ausrichtung = p_Ausrichtung;
            p_Uebergabe.ZeitschritteParameter.Neigung = p_Neiung;
            CalcEinstrahlung(p_Uebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);

            zeitschritteModul = ((IZeitschritteRueckgabe)m_Rueckgabe).GesamtSchiefeEbende;
            for (int i = 0; i < zeitschritteModul.Length; i++)
            {
                JahresEinstrahlungFuerNeigungUndAusrichtung += zeitschritteModul[i];
            }

            // Avoids dividing by zero; a zero optimum sum gives a ratio of 0, so the method
            // returns 1.0.
            if (JahresEinstrahlungFuerOptimum != 0)
            {
                verhaeltnis = JahresEinstrahlungFuerNeigungUndAusrichtung / JahresEinstrahlungFuerOptimum;
            }
            else
            {
                verhaeltnis = 0.0;
            }

            return 1.0 - verhaeltnis;
        }

        /// <summary>
        /// Averages the temperature only over time steps whose tilted-plane irradiance is positive.
        /// Example: temperatures 10, 14 and 18 where only the last two have irradiance above 0 give
        /// (14 + 18) / 2 = 16. GesamtSchiefeEbende must be at least as long as Temperatur, or
        /// indexing throws.
        /// </summary>
        public double TaeglicheDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe)
        {
            double[] zeitschritteArray;
            double summeTemperaturAkkumulator = 0;
            int summeTemperaturanzahl = 0;

            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
            CalcEinstrahlung(p_Uebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);

            zeitschritteArray = ((IZeitschritteRueckgabe)m_Rueckgabe).Temperatur;
            int zSZaehler = 0;
            while (zSZaehler < zeitschritteArray.Length)
            {
                if (((IZeitschritteRueckgabe)m_Rueckgabe).GesamtSchiefeEbende[zSZaehler] > 0)
                {
                    summeTemperaturAkkumulator += zeitschritteArray[zSZaehler];
                    summeTemperaturanzahl++;
                }
                zSZaehler++;
            }

            // No irradiated step gives 0 instead of a division by zero.
            if (summeTemperaturanzahl <= 0)
            {
                return 0;
            }
            return (summeTemperaturAkkumulator / summeTemperaturanzahl);
        } 

        /// <summary>
        /// Maximum temperature over the irradiated steps only. If no step has positive irradiance,
        /// double.MinValue is returned unchanged.
        /// </summary>
        public double TaeglicheMaxDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe)
        {
            double[] zeitschritteArray;
            double maxTemperatur = double.MinValue;
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
            CalcEinstrahlung(p_Uebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);
            zeitschritteArray = ((IZeitschritteRueckgabe)m_Rueckgabe).Temperatur;
            int zSZaehler = 0;
            while (zSZaehler < zeitschritteArray.Length)
            {
                if (((IZeitschritteRueckgabe)m_Rueckgabe).GesamtSchiefeEbende[zSZaehler] > 0)
                {
                    if (maxTemperatur <= zeitschritteArray[zSZaehler])
                    {
                        maxTemperatur = zeitschritteArray[zSZaehler];
                    }
                }
                zSZaehler++;
            }
            return maxTemperatur;
        }

        /// <summary>
        /// Minimum temperature over the irradiated steps only. If no step has positive irradiance,
        /// double.MaxValue is returned unchanged.
        /// </summary>
        public double TaeglicheMinDurchschnittsTemperatur(IZeitschritteUebergabe p_Uebergabe)
        {
            double[] zeitschritteArray;
            double minTemperatur = double.MaxValue;
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
            CalcEinstrahlung(p_Uebergabe, EinstrahlungsdatenAufloesung.Stunden, EinstrahlungsdatenDarstellung.Zeitschritte);
            zeitschritteArray = ((IZeitschritteRueckgabe)m_Rueckgabe).Temperatur;
            int zSZaehler = 0;
            while (zSZaehler < zeitschritteArray.Length)
            {
                if (((IZeitschritteRueckgabe)m_Rueckgabe).GesamtSchiefeEbende[zSZaehler] > 0)
                {
                    if (minTemperatur >= zeitschritteArray[zSZaehler])
                    {
                        minTemperatur = zeitschritteArray[zSZaehler];
                    }
                }
                zSZaehler++;
            }
            return minTemperatur;
        }

        /// <summary>
        /// Unlike the private variants, this stores the helper's return value as the new result
        /// object, so Rueckgabe afterwards refers to whatever the helper returned. The as cast
        /// passes null if the injected object is not an IZeitschritteRueckgabe.
        /// </summary>
        public void GetZeitschritteFuenfZehnMinuten(IZeitschritteUebergabe p_ZeitschritteUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            this.m_Rueckgabe = Zeitschritte.GetZeitschritteFuenfZehnMinuten(this.m_Rueckgabe as IZeitschritteRueckgabe, p_ZeitschritteUebergabe);
        }

        /// <summary>
        /// Hourly counterpart of the method above, and it also replaces the stored result object
        /// with the helper's return value.
        /// </summary>
        public void GetZeitschritteStunden(IZeitschritteUebergabe p_ZeitschritteUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            this.m_Rueckgabe = Zeitschritte.GetZeitschritteStunden(this.m_Rueckgabe as IZeitschritteRueckgabe, p_ZeitschritteUebergabe);
        }

        /// <summary>
        /// The private helpers repeat the injection check because CalcEinstrahlung does not check
        /// it. They ignore any return value, so callers read results from the stored result object
        /// itself.
        /// </summary>
        private void GetHaufigkeitenDerEinstrahlungInStundenMittelwerten(IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            Haeufigkeiten.GetHaeufigkeitenStundenWerte(this.m_Rueckgabe as IHaeufigkeitenRueckgabe, p_HaeufigkeitenUebergabe);
        }

        private void GetHaufigkeitenDerEinstrahlungInMinutenMittelwerten(IHaeufigkeitenUebergabe p_HaeufigkeitenUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            Haeufigkeiten.GetHaeufigkeitenMinutenWerte(this.m_Rueckgabe as IHaeufigkeitenRueckgabe, p_HaeufigkeitenUebergabe);
        }

        private void GetZeitschritteDerEinstrahlungInStundenMittelwerten(IZeitschritteUebergabe p_ZeitschritteUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            Zeitschritte.GetZeitschritteStunden(this.m_Rueckgabe as IZeitschritteRueckgabe, p_ZeitschritteUebergabe);
        }

        /// <summary>
        /// The minute resolution of CalcEinstrahlung goes to GetZeitschritteMinuten, not to the
        /// public GetZeitschritteFuenfZehnMinuten path.
        /// </summary>
        private void GetZeitschritteDerEinstrahlungInMinutenMittelwerten(IZeitschritteUebergabe p_ZeitschritteUebergabe)
        {
            if (m_Rueckgabe == null)
            {
                throw new InjectionNotSetWetterdatenSyntheseServiceException();
            }
          
            Zeitschritte.GetZeitschritteMinuten(this.m_Rueckgabe as IZeitschritteRueckgabe, p_ZeitschritteUebergabe);
        }

        #endregion

    }
}
