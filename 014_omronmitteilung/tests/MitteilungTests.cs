using System;
using System.Globalization;
using System.Resources;
using System.Threading;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.events;
using omron.contracts.models;
using omron.mitteilung.localization;
using omron.mitteilung.models;
using omron.mitteilung.services;
using omron.mitteilung.viewmodels;
using Xunit;

namespace omron.mitteilung.Tests
{
    public class MitteilungTests
    {
        private class Nachricht : IHilfeNachricht { }

        // M1: Kontexthilfe zu einem Schlüssel, in der gewählten Sprache; das Hilfefenster sammelt Nachrichten aus Ereignissen.
        [Fact]
        public void M1_KontexthilfeUndHilfefenster()
        {
            var kultur = Thread.CurrentThread.CurrentUICulture;
            try
            {
                var container = new UnityContainer();
                container.RegisterType<IHilfeM, HilfeM>();
                var events = new EventAggregator();
                var hilfe = new HilfeVm(new HilfeService(container), events);
                events.GetEvent<SpracheChangedEvent>().Publish(new CultureInfo("de-DE"));
                events.GetEvent<HelpTextChangedEvent>().Publish(Tuple.Create(Resources.ResourceManager, "GeneratorHilfe_Tip"));
                Assert.Equal("Tipp", hilfe.HelpText);
                events.GetEvent<SpracheChangedEvent>().Publish(new CultureInfo("en-US"));
                Assert.Equal("Tip", hilfe.HelpText);

                var fenster = new HilfeFensterVm(events);
                var nachricht = new Nachricht();
                events.GetEvent<AddHilfeNachrichtEvent>().Publish(nachricht);
                events.GetEvent<AddHilfeNachrichtEvent>().Publish(nachricht);
                Assert.Single(fenster.Nachrichten);
                events.GetEvent<ClearHilfeNachrichtenEvent>().Publish(null);
                Assert.Empty(fenster.Nachrichten);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = kultur;
            }
        }

        // M2: die Übersicht zeigt zu jeder Warnmeldung den Text "Warnung_<Name>" (deutsch und englisch).
        [Fact]
        public void M2_WarnungstexteZuJederWarnmeldung()
        {
            foreach (Warnmeldung warnung in Enum.GetValues(typeof(Warnmeldung)))
                foreach (var sprache in new[] { "de", "en" })
                    Assert.False(string.IsNullOrEmpty(Resources.ResourceManager.GetString("Warnung_" + warnung, new CultureInfo(sprache))), warnung + " " + sprache);
        }
    }
}
