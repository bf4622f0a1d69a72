using System.Runtime.CompilerServices;

// The cart's model (internal) is tested beside the controls.
[assembly: InternalsVisibleTo("013_JallavikCmsControls.Tests")]
