using System.Runtime.CompilerServices;

// The tests build the module's view models that need no WPF (the MPPT check) directly.
[assembly: InternalsVisibleTo("omron.ergebnis.Tests")]
