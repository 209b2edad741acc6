using Microsoft.Practices.Prism.Logging;
using omron.contracts.antwort;
using System;

namespace omron.verwaltung.antwort
{
    /// <summary>
    /// Klasse zum Erzeugen von IAntwortObjekt
    /// </summary>
    public class AntwortHelperService : IAntwortHelperService
    {
        /// <summary>
        /// Hilfsmethode zum Erstellen eines IAntwortObjekt
        /// </summary>
        /// <typeparam name="T">Der gewünschte Rückgabetyp.</typeparam>
        /// <param name="p_Ex">Eine beim Prozess aufgetretene Exception.</param>
        /// <returns>Das Antwortobjekt.</returns>
        public IAntwortObjekt<T> GetAntwortObjekt<T>(Exception p_Ex, Category p_EventType = Category.Warn) 
        {
            // This overload always reports failure. Daten stays at the default of T, e.g. null for
            // reference types or 0 for int.
            AntwortObjekt<T> result = new AntwortObjekt<T>()
                                      {
                                            Erfolgreich = false
                                      };

           // A null exception yields a failed result with no messages.
           if (p_Ex != null)
           {
               // The message type defaults to Warn, unlike Nachricht(Exception), which uses
               // Exception.
               result.Nachrichten.Add(new Nachricht(p_Ex, p_EventType));
           }
            
           return result; 
        }

        /// <summary>
        /// Hilfsmethode zum Erstellen eines IAntwortObjekt
        /// </summary>
        /// <typeparam name="T">Der gewünschte Rückgabetyp.</typeparam>
        /// <param name="p_Success">Zeigt ob der Prozess erfolgreich beendet wurde.</param>
        /// <param name="p_Objekt">Das Objekt mit dem zurückgegebenen Werten.</param>
        /// <returns>Das Antwortobjekt.</returns>
        public IAntwortObjekt<T> GetAntwortObjekt<T>(bool p_Success, T p_Objekt)
        {
            AntwortObjekt<T> result = new AntwortObjekt<T>()
            {
                Erfolgreich = p_Success,
                Daten = p_Objekt
            };

            return result;
        }

        /// <summary>
        /// Hilfsmethode zum Erstellen eines IAntwortObjekt
        /// </summary>
        /// <param name="p_Success">Zeigt ob der Prozess erfolgreich beendet wurde.</param>
        /// <param name="p_Ex">Optional eine beim Prozess aufgetretene Exception.</param>
        /// <returns>Das Antwortobjekt.</returns>
        public IAntwortObjekt GetAntwortObjekt(bool p_Success, Exception p_Ex, Category p_EventType = Category.Warn)
        {
            // The success flag does not depend on the exception, so a successful result may still
            // carry a message.
            AntwortObjekt result = new AntwortObjekt()
            {
                Erfolgreich = p_Success
            };

            if (p_Ex != null)
            {
                result.Nachrichten.Add(new Nachricht(p_Ex, p_EventType));
            }

            return result;
        }

        /// <summary>
        /// Hilfsmethode zum Erstellen eines IAntwortObjekt
        /// </summary>
        /// <param name="p_Success">Zeigt ob der Prozess erfolgreich beendet wurde.</param>
        /// <returns>Das Antwortobjekt.</returns>
        public IAntwortObjekt GetAntwortObjekt(bool p_Success)
        {
            // T cannot be inferred from null, so this binds to the non-generic overload and adds
            // no message.
            return GetAntwortObjekt(p_Success, null);
        }
    }
}
