using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Bitwise values for tag types
    /// </summary>
    [Flags]
    public enum TagTypes
    {
        /// <value>0</value>
        All = 0,
        /// <value>1</value>
        UserDefault = 1,
        /// <value>2</value>
        GroupDefault = 2,
        /// <value>4</value>
        LibraryDefault = 4,
        /// <value>8</value>
        ContentDefault = 8,
        /// <summary>
        /// The tag kinds by the object type they tag.
        /// </summary>
        Undefined = All,
        User = UserDefault,
        CommunityGroup = GroupDefault,
        Content = ContentDefault,
        Calendar = 16
    }
}
