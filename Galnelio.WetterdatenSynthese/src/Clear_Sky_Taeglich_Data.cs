/*
 * Holds two settable double values with no validation or other logic.
 */
namespace Galnelio.WetterdatenSynthese
{
    class Clear_Sky_Taeglich_Data
    {

        public double kd_max_global
        {
            get;
            set;
        }
        public double E_G_clear_hor_day_global
        {
            get;
            set;
        }
    }
}
