// Haeufigkeiten.cs imports this namespace but uses no type from it; the declaration lets the
// using directive resolve.
namespace Galnelio.ADConverter
{
}
