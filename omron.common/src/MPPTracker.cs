/*
 * Holds one MPP tracker's electrical limits behind IMPPTracker. Three values use explicit backing
 * fields and the rest are auto-properties. Every setter stores its value unchanged.
 */
namespace omron.common
{
    /// <summary>
    /// Plain data holder for terminal count and DC current and power limits. No validation, so zero
    /// or negative values pass through.
    /// </summary>
    class MPPTracker : Galnelio.Interface.Elektrik.IMPPTracker
    {
        private int m_AnzahlAnschlussklemmen;
        private decimal m_IdcMax_A;
        private decimal m_PdcMax_W;

        public int AnzahlAnschlussklemmen
        {
            get { return m_AnzahlAnschlussklemmen; }
            set { m_AnzahlAnschlussklemmen = value; }
        }

        public decimal IdcMax_A
        {
            get { return m_IdcMax_A; }
            set { m_IdcMax_A = value; }
        }

        public decimal PdcMax_W
        {
            get { return m_PdcMax_W; }
            set { m_PdcMax_W = value; }
        }

        public decimal IscMax_A { get; set; }
        public decimal UmppMinSymetrisch_V { get; set; }
        public decimal UmppMinAssymetrisch_V { get; set; }
        public decimal ImppMaxSymetrisch_A { get; set; }
        public decimal ImppMaxAssymetrisch_A { get; set; }
        /// <summary>
        /// This has no initializer, so it stays null until set.
        /// </summary>
        public System.Collections.Generic.List<System.Drawing.PointF> SpannungsAbhaenigerWirkungsgrad { get; set; }
        /// <summary>
        /// It is a plain integer, and nothing here relates it to AnzahlAnschlussklemmen.
        /// </summary>
        public int MinAnzahlStrings { get; set; }
    }
}
