/*
 * UpdateMetaDataForFolder takes a single object, matching the WaitCallback and TimerCallback
 * delegate shape.
 */
namespace Jallavik.WindowsServices.Core.ServiceContent.Metadata
{
    public interface IMetadataService
    {
        void UpdateMetaDataForFolder(object stateInfo);
    }
}
