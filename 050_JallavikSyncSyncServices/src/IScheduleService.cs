/*
 * Declares a WCF service contract whose operations schedule, delete and refresh sync and
 * deployment schedules, most of them keyed by a schedule id and a connection string.
 */
using System.ServiceModel;
using Microsoft.Practices.Unity;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// The integration service exposes methods to manage user's schedules
    /// </summary>
    [ServiceContract(Namespace = "http://jallavik.com/scheduleservice")]
    public interface IScheduleService
    {
        /// <summary>
        /// Has no OperationContract attribute, so WCF does not expose it to remote clients; an
        /// implementation receives its Unity container only through a direct local call.
        /// </summary>
        void Init(IUnityContainer container);

        #region Operations

        [OperationContract]
        void ScheduleSync(long scheduleId, string connectionString);

        [OperationContract]
        void ScheduleAllSync(string dataconfigStr);

        [OperationContract]
        void DeleteScheduleSync(long scheduleId, string connectionString);

        [OperationContract]
        void RefreshContentSchedules();

        [OperationContract]
        void ScheduleDeployment(long scheduleId, string connectionString);

        #endregion
    }
}
