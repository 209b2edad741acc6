// PVModul.cs imports Galnelio.Artikel.PVM.Enum, .Reader and .Writer but uses no type from them. C# only
// knows a namespace that holds a type, so each holds one internal marker type and nothing else.
namespace Galnelio.Artikel.PVM.Enum { internal static class Namensraum { } }
namespace Galnelio.Artikel.PVM.Reader { internal static class Namensraum { } }
namespace Galnelio.Artikel.PVM.Writer { internal static class Namensraum { } }
