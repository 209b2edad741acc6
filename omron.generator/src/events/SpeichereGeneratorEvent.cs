using Microsoft.Practices.Prism.Events;

namespace omron.generator.events
{
    /// <summary>
    /// Wird beim Verlassen der Generatoroberfläche veröffentlicht: jeder Teilgenerator speichert dann
    /// seine Daten ins Projekt. Keine Nutzlast.
    /// </summary>
    public class SpeichereGeneratorEvent : CompositePresentationEvent<object>
    {
    }
}
