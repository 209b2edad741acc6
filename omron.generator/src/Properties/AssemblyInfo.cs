using System.Runtime.CompilerServices;

// Die Tests registrieren die Dienste des Moduls ohne seine WPF-Views (ModuleInit.RegistriereDienste).
[assembly: InternalsVisibleTo("omron.generator.Tests")]
