using System.Runtime.CompilerServices;

// The tests reach the startup helper's rules (EWSStartupHelper is internal).
[assembly: InternalsVisibleTo("Jallavik.WindowsServices.Core.Tests")]
