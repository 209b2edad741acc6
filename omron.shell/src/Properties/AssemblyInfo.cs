using System.Reflection;
using System.Runtime.InteropServices;

// Der Updatedienst (omron.update) schickt Produkt und Version der gestarteten Anwendung an den Updateserver.
[assembly: AssemblyTitle("omron.shell")]
[assembly: AssemblyProduct("omron.shell")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
[assembly: ComVisible(false)]
