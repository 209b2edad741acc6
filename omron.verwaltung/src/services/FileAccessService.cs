/*
 * Reads and writes objects as XML through the Serialisierer, choosing compression and encryption
 * from the file name's ending. Each Serialize and Deserialize call wraps its outcome in an answer
 * object from the answer helper, and an exception becomes a failed answer instead of being thrown.
 * Installiere is the exception to this and lets IO errors propagate. GetEinstellungen is the one
 * place that maps a name to settings, so writing, reading and installing agree on the format of
 * any given file.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Xml;
using Galnelio.Artikel;
using omron.contracts.antwort;
using omron.contracts.services;

namespace omron.verwaltung.services
{
    /// <summary>
    /// Lesen und Schreiben von Objekten als XML über den Serialisierer. Dateien mit der Endung
    /// ".zipenc" (die Datenbanken unter DB\*.xml.zipenc) sind komprimiert und verschlüsselt, ".zip"
    /// nur komprimiert, alle anderen (Projekte, eigene PV-Module) Klartext.
    /// </summary>
    public class FileAccessService : IFileAccessService
    {
        private readonly IAntwortHelperService m_AntwortHelperService;

        public FileAccessService(IAntwortHelperService p_AntwortHelperService)
        {
            m_AntwortHelperService = p_AntwortHelperService;
        }

        /// <summary>
        /// Die Einstellungen, mit denen eine Datei dieses Namens geschrieben und gelesen wird.
        /// </summary>
        public static Einstellungen GetEinstellungen(string p_Filename)
        {
            // The test ignores case, so "Orte.xml.ZIPENC" gets both flags. A name ending in
            // ".zipenc" does not end in ".zip", so the two tests never both match. A null name
            // throws here.
            if (p_Filename.EndsWith(".zipenc", StringComparison.OrdinalIgnoreCase))
            {
                return Einstellungen.Komprimiert | Einstellungen.Verschluesselt;
            }
            if (p_Filename.EndsWith(".zip", StringComparison.OrdinalIgnoreCase))
            {
                return Einstellungen.Komprimiert;
            }
            return Einstellungen.Klartext;
        }

        public IAntwortObjekt Serialize<T>(T p_Obj, XmlTextWriter p_Writer)
        {
            try
            {
                return m_AntwortHelperService.GetAntwortObjekt(Serialisierer.Current.Serialize(p_Obj, p_Writer));
            }
            catch (Exception ex)
            {
                return m_AntwortHelperService.GetAntwortObjekt(false, ex);
            }
        }

        public IAntwortObjekt Serialize<T>(T p_Obj, string p_Filename)
        {
            try
            {
                // The target folder is created first, so a file can be written into a folder that
                // does not exist yet. A failure here comes back as a failed answer.
                string verzeichnis = Path.GetDirectoryName(Path.GetFullPath(p_Filename));
                if (!Directory.Exists(verzeichnis))
                {
                    Directory.CreateDirectory(verzeichnis);
                }
                return m_AntwortHelperService.GetAntwortObjekt(Serialisierer.Current.Serialize(p_Obj, p_Filename, GetEinstellungen(p_Filename)));
            }
            catch (Exception ex)
            {
                return m_AntwortHelperService.GetAntwortObjekt(false, ex);
            }
        }

        public IAntwortObjekt<T> Deserialize<T>(string p_Filename)
        {
            // Success requires the read object to be an instance of T, so the cast below cannot
            // fail. On failure, the exception from the Type-based call is not passed on and the
            // data is default(T).
            IAntwortObjekt<object> antwort = Deserialize(p_Filename, typeof(T));
            if (antwort.Erfolgreich)
            {
                return m_AntwortHelperService.GetAntwortObjekt(true, (T)antwort.Daten);
            }
            return m_AntwortHelperService.GetAntwortObjekt(false, default(T));
        }

        public IAntwortObjekt<T> Deserialize<T>(XmlTextReader p_Reader)
        {
            try
            {
                object obj = Serialisierer.Current.Deserialize(p_Reader, typeof(T));
                // A null result is not "is T", so it counts as a failure rather than a successful
                // null.
                return m_AntwortHelperService.GetAntwortObjekt(obj is T, obj is T ? (T)obj : default(T));
            }
            catch (Exception ex)
            {
                return m_AntwortHelperService.GetAntwortObjekt<T>(ex);
            }
        }

        public IAntwortObjekt<object> Deserialize(string p_Filename, Type p_Type)
        {
            try
            {
                // Der Serialisierer liefert null, wenn die Datei fehlt oder nicht gelesen werden kann
                object obj = Serialisierer.Current.Deserialize(p_Filename, p_Type, GetEinstellungen(p_Filename));
                // Success needs a non-null object of the requested type. An object of another type
                // is still returned as data, but flagged unsuccessful.
                return m_AntwortHelperService.GetAntwortObjekt(obj != null && p_Type.IsInstanceOfType(obj), obj);
            }
            catch (Exception ex)
            {
                return m_AntwortHelperService.GetAntwortObjekt<object>(ex);
            }
        }

        /// <summary>
        /// Schreibt eine Datei (Klartext) unter neuem Namen, mit den Einstellungen, die dieser Name
        /// verlangt; so kommen die mitgelieferten Datenbanken beim ersten Start nach %APPDATA%.
        /// </summary>
        /// <param name="p_Quelle">Die Datei im Klartext.</param>
        /// <param name="p_Ziel">Die zu schreibende Datei.</param>
        public void Installiere(string p_Quelle, string p_Ziel)
        {
            string verzeichnis = Path.GetDirectoryName(Path.GetFullPath(p_Ziel));
            if (!Directory.Exists(verzeichnis))
            {
                Directory.CreateDirectory(verzeichnis);
            }
            Einstellungen einstellungen = GetEinstellungen(p_Ziel);
            // The streams are stacked so that copied bytes are first gzip-compressed, then
            // encrypted, then written to the file. For ".zip" only compression applies, and for
            // any other name the bytes pass unchanged.
            using (Stream quelle = File.OpenRead(p_Quelle))
            {
                Stream ziel = new FileStream(p_Ziel, FileMode.Create);
                if ((einstellungen & Einstellungen.Verschluesselt) == Einstellungen.Verschluesselt)
                {
                    ziel = new CryptoStream(ziel, new RijndaelManaged().CreateEncryptor(Serialisierer.Schluessel(), Serialisierer.InitVektor()), CryptoStreamMode.Write);
                }
                if ((einstellungen & Einstellungen.Komprimiert) == Einstellungen.Komprimiert)
                {
                    ziel = new GZipStream(ziel, CompressionMode.Compress);
                }
                // Disposing the outermost stream closes the whole chain, which flushes the
                // remaining GZip data and the final cipher block into the file.
                using (ziel)
                {
                    quelle.CopyTo(ziel);
                }
            }
        }
    }
}
