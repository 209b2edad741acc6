using System;
using Galnelio.Common.Data;
using Galnelio.Common.Base;

namespace Galnelio.Artikel.Data
{
    /// <summary>
    /// Dictiionary zur Speicherung einer Containerliste.
    /// </summary>
    [Serializable()]
    public class ContainerDictionary : Dictionary<string, Container>
    {
        #region Constructors
        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        public ContainerDictionary() : base() { }

        /// <summary>
        /// Klonkonstruktor
        /// </summary>
        /// <param name="p_ContainerDictionary"> Container-Liste</param>
        public ContainerDictionary(ContainerDictionary p_ContainerDictionary)
            : base(p_ContainerDictionary)
        {
        }
        #endregion

        #region Methods
        /// <summary>
        /// Erzeuge eine unabhängige Kopie der Klasse
        /// </summary>
        /// <returns>Kopie der Liste</returns>
        public override object Clone()
        {
            // The copy constructor fills a new dictionary with the same keys and entries, so
            // adding or removing keys in the copy leaves the original unchanged.
            return new ContainerDictionary(this);
        }
        #endregion
    }
}
