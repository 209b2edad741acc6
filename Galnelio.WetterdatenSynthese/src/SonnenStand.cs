using System;

namespace Galnelio.WetterdatenSynthese
{
    static class SonnenStand
    {
        /// <summary>
        /// Berechnung des Sonnenstandes für eine bestimmten Datum und Uhrzeit.
        /// Gilt für der Nordhalbkugel.
        /// </summary>
        /// <param name="p_GeoBreite_grad">Geographische Breite in Grad</param>
        /// <param name="p_GeoLaenge_grad">Geographische Länge in Grad</param>
        /// <param name="p_Zeitzone">Zeitzonenverschiebung, Deutschland z.B.: 1</param> 
        /// <param name="p_Tag">Der wievielte Tag des Jahres ist heute.</param> 
        /// <param name="p_StundeAmTag">Stunde</param> 
        public static SonnenStandData Berechnung(double p_GeoBreite_grad, double p_GeoLaenge_grad, double p_Zeitzone, int p_Tag, double p_StundeAmTag)
        {
            try
            {
                SonnenStandData _SonnenStand = new SonnenStandData();

                Double J_ = GetJulianischenTag(p_Tag);
                Double delta = GetDelta(J_);
                Double pi = Konstanten.PI;
                Double WOZ = GetWoz(J_, p_StundeAmTag, p_Zeitzone, p_GeoLaenge_grad);

                // The hour angle is 15° per hour from true noon, so it is positive before noon and
                // zero at WOZ 12.
                Double StundenWinkel = (12 - WOZ) * 15;

                _SonnenStand.Sonnenhoeh = 180 / pi * Math.Asin(Math.Cos(StundenWinkel * 2*pi / 360) * Math.Cos(p_GeoBreite_grad * 2 * pi / 360) * Math.Cos(delta * 2 * pi / 360) + Math.Sin(p_GeoBreite_grad * 2 * pi / 360) * Math.Sin(delta * 2 * pi / 360));

                _SonnenStand.Azimut = 0;

                // A sun below the horizon is clamped to elevation 0 and keeps azimuth 0, so
                // callers cannot tell night from a sun due south on the horizon.
                if (_SonnenStand.Sonnenhoeh < 0)
                {
                    _SonnenStand.Sonnenhoeh = 0;
                }
                
                else
                {
                    // Acos only yields 0..180°, so the morning half is negated to put it on the
                    // minus side of south.
                    if (WOZ <= 12)
                    {
                        _SonnenStand.Azimut = 180 / pi * Math.Acos(((Math.Sin(_SonnenStand.Sonnenhoeh * 2 * pi / 360) * Math.Sin(p_GeoBreite_grad * 2 * pi / 360) - Math.Sin(delta * 2 * pi / 360)) / (Math.Cos(_SonnenStand.Sonnenhoeh * 2 * pi / 360) * Math.Cos(p_GeoBreite_grad * 2 * pi / 360))));
                        _SonnenStand.Azimut = _SonnenStand.Azimut * -1;
                    }
                    else
                    {
                        _SonnenStand.Azimut = 180 / pi * Math.Acos(((Math.Sin(_SonnenStand.Sonnenhoeh * 2 * pi / 360) * Math.Sin(p_GeoBreite_grad * 2 * pi / 360) - Math.Sin(delta * 2 * pi / 360)) / (Math.Cos(_SonnenStand.Sonnenhoeh * 2 * pi / 360) * Math.Cos(p_GeoBreite_grad * 2 * pi / 360))));
                
                    }
                }

                return _SonnenStand;
            }

            catch (Exception e)
            {
                // Any failure is only printed and null is returned, so callers must check for
                // null.
                Console.WriteLine(e.Message + "\r\n" + e.StackTrace);
            }
         
            return null;
        }

        /// <summary>
        /// Berechnung der Gradzahl der Deklination der Sonne für den gewünschten Tag.
        /// </summary>
        /// <param name="J_">Tag im Jahr nach dem Zählsystem des julianischen Kalender</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double GetDelta(Double J_)
        {
            // The result is in degrees and stays within about ±23.4°, negative in winter.
            return 0.3948 - 23.2559 * Math.Cos((J_ + 9.1) * 2 * Konstanten.PI / 360) - 0.3915 * Math.Cos((2 * J_ + 5.4)   * 2 * Konstanten.PI / 360) - 0.1764 * Math.Cos((3 * J_ + 105.2) * 2 * Konstanten.PI / 360);
        }

        /// <summary>
        /// Berechnung der wahren Ortszeit (WOZ).
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double GetWoz(Double J_, double p_StundeAmTag, Double p_Zeitzone, Double p_GeoLaenge_grad)
        {
            double result;
            // Taking half an hour off makes the position refer to the middle of the hour that ends
            // at p_StundeAmTag, e.g. hour 13 gives 12.5.
            double stundenmitte = p_StundeAmTag - 0.5;
            // Equation of time, the summed cosine terms are in minutes and dividing by 60 turns
            // them into hours.
            double zeitgleichung_h = (0.0066 + 7.3525 * Math.Cos((J_ + 85.9) * 2 * Konstanten.PI / 360) + 9.9359 * Math.Cos((2 * J_ + 108.9) * 2 * Konstanten.PI / 360) + 0.3387 * Math.Cos((3 * J_ + 105.2) * 2 * Konstanten.PI / 360)) / Konstanten.MinutenProStunde;
            // Shifts the clock time to local mean time. The +1 and the 15° reference meridian
            // together amount to (p_Zeitzone - 1) hours of offset; at longitude 10° with zone 1,
            // mittlereOrtszeit = stundenmitte - 0.333.
            double mittlereOrtszeit = stundenmitte - p_Zeitzone + 1 - 4 * (15 - p_GeoLaenge_grad) / Konstanten.MinutenProStunde;
            result = mittlereOrtszeit + zeitgleichung_h;
            return result;
        }

        /// <summary>
        /// Berechnung des Julianischen Tages anhand des Tages im Jahr.
        /// </summary>
        /// <param name="p_Tag">Zählsystem des gregorianischen Kalenders.</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static double GetJulianischenTag(int p_Tag)
        {
            //365.2564 wird als Tropisches Jahr bezeichnet.
            return p_Tag * 360.0 / 365.2564;
        }
    }

    class SonnenStandData
    {
        public SonnenStandData()
        {
            this.Sonnenhoeh = 0;
            this.Azimut = 0;
        }

        /// <summary>
        /// Sonnenhöhe in Grada.
        /// </summary>
        public double Sonnenhoeh { get; set; }

        /// <summary>
        /// Azimut der Sonne bezogen auf Süd (Gelten für der Nordhalbkugel).
        /// </summary>
        /// <remarks>
        /// Süden = 0
        /// Osten = 90 bzw. -90
        /// Norden = 180 bzw. -180
        /// </remarks>
        public double Azimut { get; set; }
    }
}
