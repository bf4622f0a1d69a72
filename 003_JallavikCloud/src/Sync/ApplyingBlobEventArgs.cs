/*
 * Holds read-only data for a blob change being applied during a sync: the change type, the current
 * blob name, and for changes that need them, the new blob name and relative path. All values are
 * fixed in the constructor. The two-argument form sets the new name and relative path to empty
 * strings, not null.
 */
using System;
using System.Runtime.Remoting;
using System.Security.Policy;

using Microsoft.Synchronization.Files;

namespace Jallavik.Cloud.Sync {
    internal class ApplyingBlobEventArgs : EventArgs {
        
        private ChangeType _changeType;
        private string _currentBlobName;
        private string _newBlobName;
        private string _relativePath;

        public ApplyingBlobEventArgs(ChangeType changeType, string currentBlobName) : this(changeType, currentBlobName, "", "") {
        }

        public ApplyingBlobEventArgs(ChangeType changeType, string currentBlobName, string newBlobName, string relativePath) {
            _changeType = changeType;
            _currentBlobName = currentBlobName;
            _newBlobName = newBlobName;
            _relativePath = relativePath;
        }

        public ChangeType ChangeType {
            get {
                return _changeType;
            }
        }

        public string CurrentBlobName {
            get {
                return _currentBlobName;
            }
        }

        public string NewBlobName {
            get {
                return _newBlobName;
            }
        }

        public string RelativePath {
            get {
                return _relativePath;
            }
        }
    }
}
