/*
 * Holds the minute results of one hour: global, diffuse and direct horizontal radiation, the sun
 * position per minute, and day, hour and month. getStuendlicheMinuten constructs it, sets Tag and
 * Stunde, stores every minute's sun position and then fills the three radiation arrays by index,
 * so the arrays allocated by the constructor must exist before that method writes into them. Each
 * property only reads or replaces its backing field, with no check on length or null.
 */
namespace Galnelio.WetterdatenSynthese.Minuten_Strahlungssynthese
{
    using System;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Results for one hour: sixty slots per minute array, index i belonging to minute i + 1 of the
    /// hour.
    /// </summary>
    internal class StuendlicheMinuten_Data
    {
        /// <summary>
        /// After filling, each entry is 0 for night minutes or the hourly-scaled value capped at
        /// the extraterrestrial value.
        /// </summary>
        private double[] m_G_G_hor_minute;
        /// <summary>
        /// Diffuse part of the global minute value; a minute factor of 0.2 gives 1 - 0.09 * 0.2 =
        /// 0.982, so 98.2 percent of that minute's global value.
        /// </summary>
        private double[] m_G_G_diff_hor_minute;
        /// <summary>
        /// Filled as global minus diffuse, so at each index the direct and diffuse values add up to
        /// the global value.
        /// </summary>
        private double[] m_G_G_dir_hor_minute;


        private SonnenStandData[] m_sonnenstand;
        /// <summary>
        /// Day number that getStuendlicheMinuten also hands to the sun position and
        /// extraterrestrial routines for every minute of the hour.
        /// </summary>
        private Int32 m_tag;
        private double m_stunde;
        private Int32 m_monat;
                
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public StuendlicheMinuten_Data()
        {
            // The arrays are created here with fixed length 60, and getStuendlicheMinuten writes
            // into them by index, so replacing them through the setters must keep that length.
            G_G_hor_minute = new double[Konstanten.MinutenProStunde];
            G_G_diff_hor_minute = new double[Konstanten.MinutenProStunde];
            G_G_dir_hor_minute = new double[Konstanten.MinutenProStunde];
            // Holds the sun position for every minute, including minutes with the sun below the
            // horizon.
            sonnenstand = new SonnenStandData[Konstanten.MinutenProStunde];
            Tag = 0;
            Stunde = 0;
            // Monat stays 0 here; getStuendlicheMinuten sets only Tag and Stunde.
            Monat = 0;
        }

        public double[] G_G_hor_minute
        {
            // Returns the stored array itself, so writing an element through it changes this
            // object's data.
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this.m_G_G_hor_minute;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_G_G_hor_minute = value;
            }
        }

        public double[] G_G_diff_hor_minute
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_G_G_diff_hor_minute;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_G_G_diff_hor_minute = value;
            }
        }

        public double[] G_G_dir_hor_minute
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_G_G_dir_hor_minute;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_G_G_dir_hor_minute = value;
            }
        }

        public SonnenStandData[] sonnenstand
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_sonnenstand;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_sonnenstand = value;
            }
        }

        public Int32 Tag
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_tag;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_tag = value;
            }
        }

        public double Stunde
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_stunde;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_stunde = value;
            }
        }
        public Int32 Monat
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return this.m_monat;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                this.m_monat = value;
            }
        }

    }
}
