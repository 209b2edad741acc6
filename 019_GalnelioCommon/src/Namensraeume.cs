// Namespaces of Galnelio.Common that callers import (001 PVModul.cs: Struct, Enum; 012/017: Galnelio.Common;
// 016: Memory, Ressource; 017: Message) without using a type from them. C# only knows a namespace that
// holds a type, so each holds one internal marker type and nothing else.
namespace Galnelio.Common { internal static class Namensraum { } }
namespace Galnelio.Common.Struct { internal static class Namensraum { } }
namespace Galnelio.Common.Enum { internal static class Namensraum { } }
namespace Galnelio.Common.Memory { internal static class Namensraum { } }
namespace Galnelio.Common.Ressource { internal static class Namensraum { } }
namespace Galnelio.Common.Message { internal static class Namensraum { } }
