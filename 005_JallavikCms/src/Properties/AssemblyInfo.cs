using System.Runtime.CompilerServices;

// The part's tests reach its internal helpers (URL aliasing utilities, data layers).
[assembly: InternalsVisibleTo("005_JallavikCms.Tests")]
