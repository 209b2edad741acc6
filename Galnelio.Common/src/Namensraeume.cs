// Namespaces of Galnelio.Common that callers import (Galnelio.Artikel PVModul.cs: Struct, Enum; omron.ergebnis/omron.wechselrichter: Galnelio.Common;
// omron.verwaltung: Memory, Ressource; omron.wechselrichter: Message) without using a type from them. C# only knows a namespace that
// holds a type, so each holds one internal marker type and nothing else.
namespace Galnelio.Common { internal static class Namensraum { } }
namespace Galnelio.Common.Struct { internal static class Namensraum { } }
namespace Galnelio.Common.Enum { internal static class Namensraum { } }
namespace Galnelio.Common.Memory { internal static class Namensraum { } }
namespace Galnelio.Common.Ressource { internal static class Namensraum { } }
namespace Galnelio.Common.Message { internal static class Namensraum { } }
