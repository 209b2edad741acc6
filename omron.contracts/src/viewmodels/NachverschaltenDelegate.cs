/*
 * Declares a parameterless void delegate type for a callback that carries no data.
 */
namespace omron.contracts.viewmodels
{
    public delegate void NachverschaltenDelegate();
}
