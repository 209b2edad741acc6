/*
 * Bundles a time-step parameter object and a raw-data object so they can be passed together
 * through the two interfaces the class implements. The constructor fills both properties with
 * fresh default instances.
 */
namespace Galnelio.WetterdatenSynthese.Data.Zeitschritte
{
    public class ZeitschritteUebergabe : global::Galnelio.WetterdatenSynthese.Interface.Zeitschritte.IZeitschritteUebergabe, global::Galnelio.WetterdatenSynthese.Interface.IUebergabe
    {
        public ZeitschritteUebergabe()
        {
            // Both defaults are created here so a new instance never starts with null properties,
            // although the setters accept any value, including null, afterwards.
            this.ZeitschritteParameter = new global::Galnelio.WetterdatenSynthese.Data.Zeitschritte.ZeitschritteParameter();
            this.Rohdaten = new global::Galnelio.WetterdatenSynthese.Data.Rohdaten();
        }

        private global::Galnelio.WetterdatenSynthese.Interface.Zeitschritte.IZeitschritteParameter ____ZeitschritteParameter;
        public global::Galnelio.WetterdatenSynthese.Interface.Zeitschritte.IZeitschritteParameter ZeitschritteParameter
        {
            get
            {
                return ____ZeitschritteParameter;
            }
            set
            {
                ____ZeitschritteParameter = value;
            }
        }

        private global::Galnelio.WetterdatenSynthese.Interface.IRohdaten ____Rohdaten;
        public global::Galnelio.WetterdatenSynthese.Interface.IRohdaten Rohdaten
        {
            get
            {
                return ____Rohdaten;
            }
            set
            {
                ____Rohdaten = value;
            }
        }
    }
}
