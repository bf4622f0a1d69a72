using System;

namespace Jallavik.Cms.Widget.Multivariate
{
    /// <summary />
    [Serializable]public class MultivariateExperimentData
    {
        /// <summary />
        public long ID;
        /// <summary />
        public long ExperimentPageID;
        /// <summary />
        public long TargetPageID;
        /// <summary />
        public int MaxConversions;

    }

    /// <summary />
    [Serializable]
    public class MultivariateReportData
    {
        /// <summary />
        public int Hits;
        /// <summary />
        public int Conversions;
        /// <summary />
        public long ID = -1;
        /// <summary />
        public long PageID = -1;
        /// <summary />
        public bool Disabled = false;
        /// <summary />
        public Guid CombinationGuid = Guid.Empty;

    }

    /// <summary />
    [Serializable]
    public class ModelCacheRecord
    {
        /// <summary />
        public int Hits;
        /// <summary />
        public int Conversions;
    }
}
