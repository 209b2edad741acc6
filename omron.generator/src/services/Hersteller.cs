/*
 * Pairs an identifier string with a name string in a small mutable value type.
 */
namespace omron.generator.services
{
    using contracts.models;

    internal struct Hersteller
    {
        public string Id;
        public string Name;
    }
}
