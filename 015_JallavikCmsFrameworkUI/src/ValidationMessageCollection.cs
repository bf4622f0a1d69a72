using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    // Message that could ‘explain’ a validation failure
    [Serializable]
    public class ValidationMessageCollection : List<ValidationMessage>
    {
    }
}
