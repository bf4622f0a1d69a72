/*
 * Distinguishes adding from updating; Add is the default value, zero.
 */
namespace Jallavik.Cms.Controls
{
    public enum UploadTypeEnum { 
        Add,
        Update
    }
}
