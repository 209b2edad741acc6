using Microsoft.Practices.Unity;
using omron.contracts.models;
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace omron.verwaltung.data
{
    /// <summary>
    /// Klasse mit Auflistung aller steuerbaren PVModule
    /// </summary>
    public class PvModuleList: IXmlSerializable
    {
        /// <summary>
        /// Liste der PV-Module.
        /// </summary>
        public List<IPvModulM> List { get; set; }

        /// <summary>
        /// Im Serializer kann auf das Dependency Injection Framework zugegriffen werden.
        /// </summary>
        public static IUnityContainer UnityContainer;

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public PvModuleList()
        {
            // XmlSerializer uses this constructor, which does not set UnityContainer. The static
            // field must already be set by an earlier two-parameter construction.
            List = new List<IPvModulM>();
        }

        /// <summary>
        /// 2-Param-Konstruktor.
        /// </summary>
        /// <param name="p_List">List mit Auslegungsdaten.</param>
        /// <param name="p_UnityContainer">DI-Container</param>
        public PvModuleList(List<IPvModulM> p_List, IUnityContainer p_UnityContainer)
        {
            List = p_List;
            // The field is static, so the last container passed in applies to every instance.
            UnityContainer = p_UnityContainer;
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Methode muss NULL zurückgeben.
        /// </summary>
        /// <returns>NULL.</returns>
        public XmlSchema GetSchema()
        {
            //Muss NULL zurückgeben.
            return null;
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Deserialisiert das Objekt.
        /// </summary>
        /// <param name="p_Reader">Zu verwendnder Reader</param>  
        /// <exception cref="System.FormatException">Ein interner Fehler bei der Deserialisierung.</exception>
        public void ReadXml(XmlReader p_Reader)
        {
            // Clearing first makes a read replace the list rather than append to it.
            List.Clear();
            // An empty list (all own modules deleted) is written as an empty element.
            if (p_Reader.IsEmptyElement)
            {
                p_Reader.ReadElementString();
                return;
            }

            string element = p_Reader.LocalName;

            p_Reader.ReadStartElement(element);

            // The loop stops at the end tag of the caller's wrapping element, whose name is read
            // at runtime.
            while (p_Reader.LocalName != element || p_Reader.NodeType != XmlNodeType.EndElement)
            {
                if (p_Reader.NodeType != XmlNodeType.Element)
                {
                    if (!p_Reader.Read())
                    {
                        return;
                    }
                }

                if (p_Reader.NodeType == XmlNodeType.Element)
                {
                    switch (p_Reader.LocalName)
                    {
                        case "PvModul":
                            // The reader is still on the PvModul start tag, so the module's
                            // ReadXml must consume its own wrapping element.
                            IPvModulM model = UnityContainer.Resolve<IPvModulM>();
                            ((IXmlSerializable)model).ReadXml(p_Reader);
                            List.Add(model);
                            break;

                        default:
                            p_Reader.Skip();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Serialisiert das Objekt in das übergebene Schema.
        /// </summary>
        /// <param name="p_Writer">Writer</param>        
        public void WriteXml(XmlWriter p_Writer)
        {
            foreach (IPvModulM pvModul in List)
            {
                // Each module's content sits inside a PvModul element. The list writes no wrapping
                // element of its own.
                p_Writer.WriteStartElement("PvModul");
                ((IXmlSerializable)pvModul).WriteXml(p_Writer);
                p_Writer.WriteEndElement();
            }
        }
    }
}
