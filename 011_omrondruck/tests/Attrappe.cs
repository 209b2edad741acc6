using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using omron.contracts.antwort;
using Microsoft.Practices.Prism.Logging;

namespace omron.druck.Tests
{
    /// <summary>
    /// Eine Schnittstelle mit festen Antworten: Eigenschaften und Methoden antworten mit dem Wert der
    /// gleichnamigen Eigenschaft eines Objekts (ein Delegat wird mit den Argumenten aufgerufen), sonst
    /// mit dem Vorgabewert; gesetzte Eigenschaften werden gemerkt.
    /// </summary>
    internal class Attrappe : RealProxy
    {
        private readonly Dictionary<string, object> m_Werte = new Dictionary<string, object>();

        private Attrappe(Type p_Typ, object p_Werte) : base(p_Typ)
        {
            if (p_Werte != null)
            {
                foreach (PropertyInfo p in p_Werte.GetType().GetProperties())
                {
                    m_Werte[p.Name] = p.GetValue(p_Werte, null);
                }
            }
        }

        public static T Von<T>(object p_Werte = null)
        {
            return (T)new Attrappe(typeof(T), p_Werte).GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage p_Nachricht)
        {
            var aufruf = (IMethodCallMessage)p_Nachricht;
            var methode = (MethodInfo)aufruf.MethodBase;
            string name = methode.IsSpecialName && (methode.Name.StartsWith("get_") || methode.Name.StartsWith("set_")) ? methode.Name.Substring(4) : methode.Name;
            object ergebnis = null;
            if (methode.Name.StartsWith("set_") && methode.IsSpecialName)
            {
                m_Werte[name] = aufruf.Args[0];
            }
            else
            {
                object wert;
                if (m_Werte.TryGetValue(name, out wert))
                {
                    var funktion = wert as Delegate;
                    ergebnis = funktion != null ? funktion.DynamicInvoke(aufruf.Args) : wert;
                }
                else if (methode.ReturnType.IsValueType && methode.ReturnType != typeof(void))
                {
                    ergebnis = Activator.CreateInstance(methode.ReturnType);
                }
            }
            return new ReturnMessage(ergebnis, null, 0, aufruf.LogicalCallContext, aufruf);
        }
    }

    internal class Antwort<T> : IAntwortObjekt<T>
    {
        public Boolean Erfolgreich { get; set; }
        public List<INachricht> Nachrichten { get; set; }
        public T Daten { get; set; }
    }

    /// <summary>Antworten wie der Dienst der Verwaltung sie gibt.</summary>
    internal class AntwortHelfer : IAntwortHelperService
    {
        public static IAntwortObjekt<T> Ja<T>(T p_Daten) { return new Antwort<T> { Erfolgreich = true, Daten = p_Daten }; }
        public static IAntwortObjekt<T> Nein<T>() { return new Antwort<T>(); }

        public IAntwortObjekt<T> GetAntwortObjekt<T>(Exception p_Ex, Category p_EventType = Category.Warn) { return Nein<T>(); }
        public IAntwortObjekt<T> GetAntwortObjekt<T>(bool p_Success, T p_Objekt) { return new Antwort<T> { Erfolgreich = p_Success, Daten = p_Objekt }; }
        public IAntwortObjekt GetAntwortObjekt(bool p_Success, Exception p_Ex, Category p_EventType = Category.Warn) { return new Antwort<object> { Erfolgreich = p_Success }; }
        public IAntwortObjekt GetAntwortObjekt(bool p_Success) { return new Antwort<object> { Erfolgreich = p_Success }; }
    }
}
