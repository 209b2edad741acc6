using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Galnelio.WetterdatenSynthese.Tests")]
