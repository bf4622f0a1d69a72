/*
 * Exception with a message and two settable lists for rejected file and directory filters; both
 * lists stay null until a caller assigns them.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
    public class InvalidFiltersException : ApplicationException
    {
        public InvalidFiltersException(string message) : base(message)
        { }
        
        public List<string> InvalidFileFilters
        {
            get;
            set;
        }

        public List<string> InvalidDirectoryFilters
        {
            get;
            set;
        }

    }
}
