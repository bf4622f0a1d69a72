using System.Runtime.CompilerServices;

// The tests reach the Microsoft providers' internal request builders and response builders.
[assembly: InternalsVisibleTo("021_JallavikCmsSearch.Tests")]
