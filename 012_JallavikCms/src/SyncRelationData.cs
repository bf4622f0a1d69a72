/*
 * Defines three types for site synchronisation. SyncSitesData pairs a local SiteData with a
 * Remote_SiteData, SyncRelationData pairs one relation Schedule with an array of profile
 * Schedules, and Remote_SiteData adds a remote address to the SiteData paths. Object fields start
 * as null until assigned.
 */
using System;
using Jallavik.Cms;

namespace Jallavik.Cms
{

    [Serializable()]
    public class SyncSitesData
    {
        private SiteData _localSiteData;
        private Remote_SiteData _remoteSiteData;

        public SiteData LocalSiteData
        {
            get
            {
                return _localSiteData;
            }
            set
            {
                _localSiteData = value;
            }
        }

        public Remote_SiteData RemoteSiteData
        {
            get
            {
                return _remoteSiteData;
            }
            set
            {
                _remoteSiteData = value;
            }
        }
    }

    [Serializable()]
    public class SyncRelationData    
    {
        private Schedule _syncRelation;        
        private Schedule[] _syncProfiles;

        public Schedule SyncRelation
        {
            get
            {
                return _syncRelation;
            }
            set
            {
                _syncRelation = value;
            }
        }

        public Schedule[] SyncProfiles
        {
            get
            {
                // The getter returns the stored array itself, so element changes a caller makes
                // are seen by every holder of this object.
                return _syncProfiles;
            }
            set
            {
                _syncProfiles = value;
            }
        }

    }


    [Serializable()]
    public class Remote_SiteData: SiteData
    {
        /// <summary>
        /// Starts as string.Empty, matching the inherited path fields.
        /// </summary>
        private string m_RemoteAddress = string.Empty;

        public string RemoteAddress
        {
            get
            {
                return this.m_RemoteAddress;
            }
            set
            {
                this.m_RemoteAddress = value;
            }
        }

    }
}
