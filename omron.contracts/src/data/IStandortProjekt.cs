/*
 * Describes an XML-serializable container of Rohdaten, Kategorie and Standort lists, tagged with a
 * Produkt string, an int XmlRevision and a System.Version.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IStandortProjekt : IXmlSerializable
    {
        String Produkt { get; set; }
        int XmlRevision { get; set; }
        Version Version { get; set; }
        List<IRohdaten> RohdatenListe { get; set; }
        List<IKategorie> KategorieListe { get; set; }
        List<IStandort> StandortListe { get; set; }
    }
}
