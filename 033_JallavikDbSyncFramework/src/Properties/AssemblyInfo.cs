using System.Runtime.CompilerServices;

// The tests reach the sync's internal helpers (validation, data loss rules, session finalizer,
// server index updater).
[assembly: InternalsVisibleTo("Jallavik.DbSync.Framework.Tests")]
