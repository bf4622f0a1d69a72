/*
 * Contract for packagers that build a package and report progress through ProgressChanged.
 */
using System;

namespace Jallavik.Cloud.Azure.Package
{
    public interface ICloudAppPackage
    {
        void BuildPackage();
        event EventHandler<CloudCommandProgressEventArgs> ProgressChanged;
    }
}
