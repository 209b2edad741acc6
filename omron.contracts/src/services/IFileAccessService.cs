/*
 * Declares generic serialization of any object, either to a file name or to an XmlTextWriter, and
 * reading it back from a file or an XmlTextReader. Every result is an IAntwortObjekt. The
 * non-generic Deserialize overload takes the target Type at run time and returns object.
 */
using System;
using System.Xml;
using omron.contracts.antwort;

namespace omron.contracts.services
{
  public interface IFileAccessService
  {
    IAntwortObjekt Serialize<T>(T p_Obj, XmlTextWriter p_Writer);

    IAntwortObjekt Serialize<T>(T p_Obj, string p_Filename);

    IAntwortObjekt<T> Deserialize<T>(string p_Filename);

    IAntwortObjekt<T> Deserialize<T>(XmlTextReader p_Reader);

    IAntwortObjekt<object> Deserialize(string p_Filename, Type p_Type);
  }
}
