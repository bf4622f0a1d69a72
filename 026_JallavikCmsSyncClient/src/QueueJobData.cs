/*
 * Plain settable data for one queued sync job, describing the job, its profile, its place in the
 * queue and its state, with no logic or validation.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using System;

namespace Jallavik.Cms.Sync.Client
{
	public class QueueJobData
	{
		public Guid JobId
		{
			get;
			set;
		}
		public long ProfileId
		{
			get;
			set;
		}
		public string ProfileName
		{
			get;
			set;
		}
		public DateTime DateQueued
		{
			get;
			set;
		}
		public ProfileType Type
		{
			get;
			set;
		}
		public string Destination
		{
			get;
			set;
		}
		public JobState State
		{
			get;
			set;
		}

		public long Position
		{
			get;
			set;
		}

	}
}
