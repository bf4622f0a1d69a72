/*
 * File and directory lists that Type marks as included in or excluded from synchronization.
 */
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	public class Filter
	{
		#region Properties

        public List<string> Files { get; set; }

        public List<string> Directories { get; set; }

        public FilterType Type { get; set; }

		#endregion
	}
}
