namespace Jallavik.Cms.BusinessObjects {
    /// <summary>
    /// Provides domain for mode.
    /// </summary>
    internal enum Mode
    {
        
        /// <summary>
        /// Provides domain for character.
        /// </summary>
        character = 0,
        
        /// <summary>
        /// Provides domain for tag.
        /// </summary>
        tag = 1,
        
        /// <summary>
        /// Provides domain for whitespace.
        /// </summary>
        whitespace = 2,
    }
    
    /// <summary>
    /// Provides domain for diffaction.
    /// </summary>
    internal enum DiffAction
    {
        
        /// <summary>
        /// Provides domain for equal.
        /// </summary>
        equal = 0,
        
        /// <summary>
        /// Provides domain for delete.
        /// </summary>
        delete = 1,
        
        /// <summary>
        /// Provides domain for insert.
        /// </summary>
        insert = 2,
        
        /// <summary>
        /// Provides domain for none.
        /// </summary>
        none = 3,
        
        /// <summary>
        /// Provides domain for replace.
        /// </summary>
        replace = 4,
    }
}
