using System.Runtime.CompilerServices;

// The tests reach the script engine and the providers, which are internal.
[assembly: InternalsVisibleTo("Jallavik.DbSync.Core.Tests")]
