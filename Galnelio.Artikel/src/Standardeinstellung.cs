/*
 * Provides one shared static de-DE culture; the empty constructor sets up nothing.
 */
using System.Globalization;

namespace Galnelio.Artikel
{
    class Standardeinstellung
    {
        #region constructors
        public Standardeinstellung()
        {
        }
        #endregion

        #region fields
        /// <summary>
        /// Created once per type and not readonly, so any caller can reassign it.
        /// </summary>
        public static CultureInfo defaultCulture = new CultureInfo("de-DE");
        #endregion
    }
}
