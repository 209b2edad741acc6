using omron.contracts.models;

namespace omron.verwaltung.models
{
    /// <summary>
    /// Modell des Hauptmenüs (hält keine Daten).
    /// </summary>
    public class MenueM : IMenueM
    {
    }

    /// <summary>
    /// Modell der Modulverwaltung (hält keine Daten).
    /// </summary>
    public class ModulverwaltungM : IModulverwaltungM
    {
    }
}
