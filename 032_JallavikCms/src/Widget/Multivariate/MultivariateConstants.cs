/*
 * Declares the callback type for previewing a multivariate combination identified by Guid.
 */
using System;

namespace Jallavik.Cms.Widget.Multivariate
{
    public delegate void PreviewFunc( Guid combinationGuid );
}
