/*
 * A WCF contract that stores a RegistrationData record and reads one back by its string file id;
 * Add returns nothing to the caller.
 */
namespace Jallavik.Cms.BusinessObjects.Settings.Registration
{
    using System.ServiceModel;

    /// <summary>
    /// Defines methods for storing and reading registration data.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(RegistrationData))]
    public interface IRegistrationServiceDal : ICmsObject
    {
        [OperationContract(Action = "Add")]
        void Add(RegistrationData data);
        [OperationContract(Action = "GetItem")]
        RegistrationData GetItem(string fileId);
    }
}
