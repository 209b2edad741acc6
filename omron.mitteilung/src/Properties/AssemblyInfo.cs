using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("omron.mitteilung.Tests")]
