/*
 * Holds five nullable coefficients, A0 to A2 and B1 to B2, behind plain get and set properties; an
 * instance is passed as the turbidity coefficients to the clear-sky calculation.
 */
using Galnelio.WetterdatenSynthese.Interface;

namespace Galnelio.WetterdatenSynthese.Data
{
    public class FourierKoeffizienten : IFourierKoeffizienten
    {
        private double? a0;
        private double? a1;
        private double? a2;
        private double? b1;
        private double? b2;

        /// <summary>
        /// Leaves every coefficient null until it is set through the properties.
        /// </summary>
        public FourierKoeffizienten()
        {

        }

        /// <summary>
        /// Assigns through the properties; null arguments stay null.
        /// </summary>
        public FourierKoeffizienten(double? pA0, double? pA1, double? pA2, double? pB1, double? pB2)
        {
            this.A0 = pA0;
            this.A1 = pA1;
            this.A2 = pA2;
            this.B1 = pB1;
            this.B2 = pB2;
        }

        public double? A0 { get { return this.a0; } set { this.a0 = value; } }
        public double? A1 { get { return this.a1; } set { this.a1 = value; } }
        public double? A2 { get { return this.a2; } set { this.a2 = value; } }
        public double? B1 { get { return this.b1; } set { this.b1 = value; } }
        public double? B2 { get { return this.b2; } set { this.b2 = value; } }
    }
}
