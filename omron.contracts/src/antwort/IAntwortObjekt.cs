/*
 * Defines a response with a success flag and a message list, plus a generic variant that adds a
 * typed Daten payload.
 */
using System;
using System.Collections.Generic;

namespace omron.contracts.antwort
{
    public interface IAntwortObjekt
    {
        Boolean Erfolgreich { get; set; }
        List<INachricht> Nachrichten { get; set; }
    }

    public interface IAntwortObjekt<T> : IAntwortObjekt
    {
        T Daten { get; set; }
    }
}
