using Galnelio.Common.Base;
using System;

namespace Galnelio.Artikel.WR.Data
{
    /// <summary>
    ///   Liste von MPP_Trackern
    /// </summary>
    [Serializable]
    public class MppTList : List<MppTracker>
    {
        /// <summary>
        ///   Konstruktor
        /// </summary>
        public MppTList() { }

        /// <summary>
        ///   Copy Konstruktor
        /// </summary>
        /// <param name="p_MppTList">MppT Liste</param>
        public MppTList(MppTList p_MppTList) : base(p_MppTList) { }

        /// <summary>
        ///   Clone des Objektes
        /// </summary>
        /// <returns>Kopie der Liste</returns>
        public override object Clone()
        {
            // This returns a new list built from this one. The MppTracker items are passed on as
            // they are.
            return new MppTList(this);
        }
    }
}
