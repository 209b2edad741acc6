/*
 * Declares factories for response objects. One kind is built from an exception logged under a
 * Prism category that defaults to Warn, the other from a success flag with optional typed data.
 */
using System;
using Microsoft.Practices.Prism.Logging;

namespace omron.contracts.antwort
{
    public interface IAntwortHelperService
    {
        IAntwortObjekt<T> GetAntwortObjekt<T>(Exception p_Ex, Category p_EventType = Category.Warn);
        IAntwortObjekt<T> GetAntwortObjekt<T>(bool p_Success, T p_Objekt);
        IAntwortObjekt GetAntwortObjekt(bool p_Success, Exception p_Ex, Category p_EventType = Category.Warn);
        IAntwortObjekt GetAntwortObjekt(bool p_Success);
    }
}
