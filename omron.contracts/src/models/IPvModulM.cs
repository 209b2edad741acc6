/*
 * Describes an XML-serializable PV module: identity strings, MPP and STC electrical values,
 * dimensions, temperature coefficients and a maximum system voltage.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.models
{
    public interface IPvModulM : IXmlSerializable
    {
        String ArtNr { get; set; }
        String Hersteller { get; set; }
        String Name { get; set; }
        Double MppLeistungW { get; set; }
        Double MppSpannungStcV { get; set; }
        Double MppStromStcA { get; set; }
        Double DcNennleistungW { get; set; }
        Double Wirkungsgrad { get; set; }
        Double KurzschlussstromStcA { get; set; }
        Double LeerlaufspannungStcV { get; set; }
        String Zelltyp { get; set; }
        String Modultechnologie { get; set; }
        Double Hoehe { get; set; }
        Double Breite { get; set; }
        Double Tiefe { get; set; }
        /// <summary>
        /// The temperature coefficients use the units their names state, mV per K and mA per K,
        /// while the other voltages and currents are in V and A.
        /// </summary>
        Double TkLeerlaufspannungMvProK { get; set; }
        Double TkKurzschlussstromMaProK { get; set; }
        /// <summary>
        /// The Initial properties form a second set of values beside the STC values and
        /// coefficients above.
        /// </summary>
        Double MppSpannungStcInitialV { get; set; }
        Double MppStromStcInitialA { get; set; }
        Double LeerlaufspannungInititalV { get; set; }
        Double KurzschlussstromStcInitialA { get; set; }
        Double TkLeerlaufspannungInitialMvProK { get; set; }
        Double TkKurzschlussstromInitialMaProK { get; set; }
        Double MaxSystemspannungV { get; set; }
    }
}
