using System;
using System.IO;
using System.Xml.Serialization;
using System.Xml;
using System.Text;
using System.IO.Compression;
using System.Security.Cryptography;

namespace Galnelio.Artikel
{
    /// <summary>
    /// Serialisierer ist eine Schnittstelle zum serialisiertem laden oder speichern von Objekten
    /// 
    /// Mit <see cref="Einstellungen.Verschluesselt"/> und <see cref="Einstellungen.Komprimiert"/> kann angepasst werden, wie ver- oder entschlüsselt werden soll.
    /// </summary>
    public class Serialisierer
    {
        static Serialisierer _instance;

        public static byte[] Schluessel()
        {
            byte[] lKey = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_");
            return lKey;
        }

        public static byte[] InitVektor()
        {
            byte[] lInit = Encoding.ASCII.GetBytes("IV_PLACEHOLDER__");
            return lInit;
        }

        static Serialisierer() { }

        private Serialisierer() { }

        public static Serialisierer Current
        {
            get
            {
                if (_instance == null)
                    _instance = new Serialisierer();

                return _instance;
            }
        }


        /// <summary>
        /// Erstellt ein XML aus einem Object
        /// </summary>
        /// <param name="obj">Object das serialisiert werden soll</param>
        /// <param name="pWriter">Strom in den das Object serialisiert wird</param>
        /// <returns>true wenn erfolgreich</returns>
        public bool Serialize(object obj, XmlTextWriter pWriter)
        {
            bool lResult = false;
            try
            {
                XmlSerializer lSerializer = new XmlSerializer(obj.GetType());

                lSerializer.Serialize(pWriter, obj);

                lResult = true;
            }
            catch (Exception ex)
            {
                System.Console.WriteLine(ex.Message + " " + ex.StackTrace);
            }
            finally
            {
                if (pWriter != null) pWriter.Close();
            }

            return lResult;
        }

        /// <summary>
        /// Serialisiert das Object in die angegebene Datei. Ueber die Einstellungen wird aufgestuert ob das Object ver- oder entschluesselt sowie komprimiert wird.
        /// </summary>
        /// <param name="obj">Object das serialisiert werden soll</param>
        /// <param name="filename">Datei in der das serialisierte Object gespeichert wird</param>
        /// <param name="pEinstellungen">Einstellungen mit der das Object geladen wird</param>
        /// <returns>True bei erfolgreichem Speichern</returns>
        public bool Serialize(object obj, string filename, Einstellungen pEinstellungen)
        {
            XmlTextWriter lWriter = null;
            bool lResult = false;

            try
            {
                Stream lFsWrite = new FileStream(filename, FileMode.Create);
                if ((pEinstellungen & Einstellungen.Verschluesselt) == Einstellungen.Verschluesselt)
                {
                    RijndaelManaged lRm = new RijndaelManaged();

                    lFsWrite = new CryptoStream(lFsWrite, lRm.CreateEncryptor(Schluessel(), InitVektor()), CryptoStreamMode.Write);
                }
                if ((pEinstellungen & Einstellungen.Komprimiert) == Einstellungen.Komprimiert)
                {
                    lFsWrite = new GZipStream(lFsWrite, CompressionMode.Compress);
                }

                lWriter = new XmlTextWriter(lFsWrite, Encoding.UTF8);

                lResult = this.Serialize(obj, lWriter);
            }
            catch (Exception ex)
            {
                System.Console.WriteLine(ex.Message + " " + ex.StackTrace);
            }
            finally
            {
                if (lWriter != null) lWriter.Close();
            }

            return lResult;
        }

        /// <summary>
        /// Entserialisiert das Object aus der angegebene Datei. Ueber die Einstellungen wird aufgestuert ob das Object ent- oder verschluesselt sowie dekomprimiert wird.
        /// </summary>
        /// <param name="filename">Datei aus der das serialisierte Object geladen wird</param>
        /// <param name="pType">Typ des Ojects was geladen wird</param>
        /// <param name="pEinstellungen">Einstellungen mit der das Object geladen wird</param>
        /// <returns>Geladenes Object</returns>
        public object Deserialize(string filename, Type pType, Einstellungen pEinstellungen)
        {
            object lObject = null;
            XmlTextReader lReader = null;

            if (!File.Exists(filename)) return null;

            try
            {
                Stream lFsRead = new FileStream(filename, FileMode.Open);
                if ((pEinstellungen & Einstellungen.Verschluesselt) == Einstellungen.Verschluesselt)
                {
                    RijndaelManaged lRm = new RijndaelManaged();

                    lFsRead = new CryptoStream(lFsRead, lRm.CreateDecryptor(Schluessel(), InitVektor()), CryptoStreamMode.Read);
                }
                if ((pEinstellungen & Einstellungen.Komprimiert) == Einstellungen.Komprimiert)
                {
                    lFsRead = new GZipStream(lFsRead, CompressionMode.Decompress);
                }

                lReader = new XmlTextReader(lFsRead);

                lObject = Deserialize(lReader, pType);
            }
            catch (Exception ex)
            {
                System.Console.WriteLine(ex.Message + " " + ex.StackTrace);
            }
            finally
            {
                if (lReader != null) lReader.Close();
            }

            return lObject;
        }

        /// <summary>
        /// Erstellt ein Object aus XML
        /// </summary>
        /// <param name="reader">XML-Strom aus dem das Object geladen wird</param>
        /// <param name="pType">Typ des Objects was geladen wird</param>
        /// <returns>Geladenes Object</returns>
        public object Deserialize(XmlTextReader reader, Type pType)
        {
            object lObject = null;
            try
            {
                reader.XmlResolver = null;

                XmlSerializer lSerializer = new XmlSerializer(pType);

                lObject = lSerializer.Deserialize(reader);
            }
            catch (Exception ex)
            {
                System.Console.WriteLine(ex.Message + " " + ex.StackTrace);
            }
            finally
            {
                if (reader != null) reader.Close();
            }

            return lObject;
        }
    }
}
