using System;
using Jallavik.Cms;


namespace Jallavik.Cms.Marketing
{
    public interface IProgram : ICmsObject
    {
        /// <summary>
        ///  New Program creation.
        /// </summary>
        /// <mode>Type</mode>
        /// <param name="program">New Program information</param>
        void Add(ProgramData program);

        /// <summary>
        /// Returns the program for the given id.
        /// </summary>
        ProgramData GetItem(long id);
    }
}
