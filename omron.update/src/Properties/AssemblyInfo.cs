using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("omron.update.Tests")]
