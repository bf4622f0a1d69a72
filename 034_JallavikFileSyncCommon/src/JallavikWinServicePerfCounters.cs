/*
 * Publishes the Windows service's activity as Windows performance counters in one category,
 * through a single shared instance reached by Default. AddCounterCreationData fills the collection
 * it is given with a definition for every counter: name, help text and a 64-bit item count type.
 * InitializeStatePerformanceCounters then opens a writable PerformanceCounter on the local machine
 * for each definition, matching it by category and counter name, and starts it at zero. Callers
 * report events through the Set, Increment and Decrement methods. Each of these asks the
 * base-class gate CanSetOrIncrementPerformanceCounter before touching its counter, and records a
 * thrown exception in its own bool flag instead of passing it on. Initialize zeroes every counter
 * again, and Dispose releases each PerformanceCounter that was opened.
 */
using System;
using System.Diagnostics;

namespace Jallavik.FileSync.Common
{

    /// <summary>
    /// The class is sealed and has only a private constructor, so outside code can only get an
    /// instance through the static _default field and the Default property. Every caller therefore
    /// shares the same PerformanceCounter objects and the same failure flags.
    /// </summary>
    public sealed class JallavikWinServicePerfCounters : BasePerformanceCounter, IDisposable
    {
        /// <summary>
        /// Each field holds a handle to one counter in the category, matching one
        /// CounterCreationData entry in AddCounterCreationData. The fields stay null until
        /// InitializeStatePerformanceCounters assigns them, which is why Dispose checks each one
        /// for null. If the gate lets a Set or Increment call through before that, the null access
        /// throws inside the method's try block and only sets that method's flag.
        /// </summary>
        PerformanceCounter _totalExceptions;
        PerformanceCounter _totalDatabaseWriteOperations;
        PerformanceCounter _totalDatabaseReadOperations;
        PerformanceCounter _totalTempFilesDeleted;
        /// <summary>
        /// Explicitly initialized to null, which is the same default every other field here
        /// receives. It is assigned in InitializeStatePerformanceCounters like the rest.
        /// </summary>
        PerformanceCounter _totalFilesIndexedForHashCode = null;

        /// <summary>
        /// These two work-progress counters are written through RawValue by the Set methods rather
        /// than incremented, so each call replaces the stored value. Example:
        /// SetInitiatingServerLocalFileSyncTotalWork(200) followed by
        /// SetInitiatingServerLocalFileSyncCompletedWork(50) leaves the counters at 200 and 50,
        /// from which a monitor can read 25 percent done.
        /// </summary>
        PerformanceCounter _initiatingServerLocalFileSyncCompletedWork;
        PerformanceCounter _initiatingServerLocalFileSyncTotalWork;
        /// <summary>
        /// From here to the conflict counter, each initiating-server counter only ever moves up by
        /// one, through its own Increment method. Only InitializeStatePerformanceCounters and
        /// Initialize put it back to zero, so its value is a running total since the last reset.
        /// </summary>
        PerformanceCounter _initiatingServerLocalFileSyncAppliedChangeCounter;
        PerformanceCounter _initiatingServerLocalFileSyncDetectingChangeCounter;
        PerformanceCounter _initiatingServerLocalFileSyncDetectedChangeCounter;
        PerformanceCounter _initiatingServerLocalFileSyncCopyingFileCounter;
        PerformanceCounter _initiatingServerLocalFileSyncApplyingChangeCounter;
        PerformanceCounter _initiatingServerRemoteFileSyncTotalFileUploadClientCalls;
        PerformanceCounter _initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls;
        PerformanceCounter _initiatingServerLocalFileSyncSkippedFileDetectedCounter;
        PerformanceCounter _initiatingServerLocalFileSyncSkippedChangeCounter;
        PerformanceCounter _initiatingServerFileSyncItemConflictCounter;

        // Peer server counters
        PerformanceCounter _remoteWCFCallsMadeCounter;
        /// <summary>
        /// The timers and threads counters are the only ones with both Increment and Decrement
        /// methods, so they track a current level rather than a running total. Example: three
        /// IncrementNumberOfThreadsCreatedCounter calls and one
        /// DecrementNumberOfThreadsCreatedCounter call leave the value at 2.
        /// </summary>
        PerformanceCounter _numberOfTimersCreatedCounter;
        PerformanceCounter _numberOfThreadsCreatedCounter;
        /// <summary>
        /// The peer-server counters mirror the initiating server's change counters under their own
        /// counter names, so activity in the two roles can be read separately even when both run in
        /// the same process.
        /// </summary>
        PerformanceCounter _peerServerLocalFileSyncDetectingChangeCounter;
        PerformanceCounter _peerServerLocalFileSyncDetectedChangeCounter;
        PerformanceCounter _peerServerLocalFileSyncCopyingFileCounter;
        PerformanceCounter _peerServerLocalFileSyncApplyingChangeCounter;
        PerformanceCounter _peerServerLocalFileSyncAppliedChangeCounter;
        PerformanceCounter _peerServerFileSyncTotalFileDownloadRequests;
        PerformanceCounter _peerServerFileSyncTotalFileUploadRequests;
        PerformanceCounter _peerServerLocalFileSyncSkippedFileDetectedCounter;
        PerformanceCounter _peerServerLocalFileSyncSkippedChangeCounter;
        PerformanceCounter _peerServerFileSyncItemConflictCounter;

        /// <summary>
        /// Created during type initialization, so the instance exists before any caller reads
        /// Default. If the base constructor throws here, type initialization fails and every later
        /// use of this class throws TypeInitializationException.
        /// </summary>
        static JallavikWinServicePerfCounters _default = new JallavikWinServicePerfCounters();
        /// <summary>
        /// There is one failure flag per public write method, not per counter. Each flag is set
        /// true by its method's catch block and passed by reference to
        /// CanSetOrIncrementPerformanceCounter on the next call, so the base-class gate can both
        /// read it and change it. Nothing in this class resets a flag to false, Initialize
        /// included.
        /// </summary>
        bool incrementTotalDatabaseWriteOperationsFailed = false;
        bool incrementTotalDatabaseReadOperationsFailed = false;
        bool incrementTotalExceptionsFailed = false;
        bool incrementTotalTempFilesDeletedFailed = false;
        /// <summary>
        /// From here on the flags rely on the default value false instead of an explicit
        /// initializer; the starting state is the same.
        /// </summary>
        bool incrementTotalFilesIndexedForHashCodeFailed;
        bool setInitiatingServerLocalFileSyncCompletedWorkFailed;
        bool setInitiatingServerLocalFileSyncTotalWorkFailed;
        bool incrementInitiatingServerLocalFileSyncAppliedChangeCounterFailed;
        bool incrementInitiatingServerLocalFileSyncDetectingChangeCounterFailed;
        bool incrementInitiatingServerLocalFileSyncDetectedChangeCounterFailed;
        bool incrementInitiatingServerLocalFileSyncCopyingFileCounterFailed;
        bool incrementInitiatingServerLocalFileSyncApplyingChangeCounterFailed;
        bool incrementInitiatingServerRemoteFileSyncTotalFileUploadClientCallsFailed;
        bool incrementInitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCallsFailed;
        bool incrementInitiatingServerLocalFileSyncSkippedFileDetectedCounterFailed;
        bool incrementInitiatingServerLocalFileSyncSkippedChangeCounterFailed;
        bool incrementInitiatingServerFileSyncItemConflictCounterFailed;
        bool incrementPeerServerLocalFileSyncDetectingChangeCounterFailed;
        bool incrementPeerServerLocalFileSyncDetectedChangeCounterFailed;
        bool incrementPeerServerLocalFileSyncCopyingFileCounterFailed;
        bool incrementPeerServerLocalFileSyncApplyingChangeCounterFailed;
        bool incrementPeerServerLocalFileSyncAppliedChangeCounterFailed;
        bool incrementPeerServerFileSyncTotalFileDownloadRequestsFailed;
        bool incrementPeerServerFileSyncTotalFileUploadRequestsFailed;
        bool incrementPeerServerLocalFileSyncSkippedFileDetectedCounterFailed;
        bool incrementPeerServerLocalFileSyncSkippedChangeCounterFailed;
        bool incrementPeerServerFileSyncItemConflictCounterFailed;
        bool incrementRemoteWCFCallsMadeCounterFailed;
        bool incrementNumberOfTimersCreatedCounterFailed;
        /// <summary>
        /// The decrement flags are separate from the increment flags for the same counters, so a
        /// failure while decrementing is recorded only here. If the gate then skips one direction
        /// but not the other, the reported level no longer equals increments minus decrements.
        /// </summary>
        bool decrementNumberOfTimersCreatedCounterFailed;
        bool incrementNumberOfThreadsCreatedCounterFailed;
        bool decrementNumberOfThreadsCreatedCounterFailed;
        
        
        /// <summary>
        /// Passes the category name and the category help text to the base class. The category name
        /// must match, character for character, the CategoryName set on every PerformanceCounter in
        /// InitializeStatePerformanceCounters; otherwise those counters point at a category this
        /// class never described.
        /// </summary>
        JallavikWinServicePerfCounters() : base("Jallavik Windows Service - Performance Counters", "Performance Counters for the Jallavik Windows Service") { }

        /// <summary>
        /// Delegates to CommonConfig.RecreatePerfCounters() on every read and keeps no copy, so any
        /// change in what that method returns is seen the next time the property is read.
        /// </summary>
        protected override bool RecreatePerfCounters
        {
            get { return CommonConfig.RecreatePerfCounters(); }
        }
     
        /// <summary>
        /// Describes every counter in the category. Each CounterName is the key
        /// InitializeStatePerformanceCounters uses to open the matching PerformanceCounter.
        /// Renaming one side without the other leaves a counter that cannot be found, and the
        /// Windows performance counter API throws InvalidOperationException when a named counter is
        /// missing from its category. All thirty entries use NumberOfItems64, a plain 64-bit count
        /// that monitors show as its raw value, with no rate or averaging.
        /// </summary>
        protected override void AddCounterCreationData(CounterCreationDataCollection counters)
        { 
            // Every type here is NumberOfItems64, which needs no companion base counter, so the
            // entries can be reordered freely. A fraction or average counter type added later
            // would need its base counter added directly after it in this collection.
            CounterCreationData exceptionsCounter = new CounterCreationData();
            exceptionsCounter.CounterName = "Jallavik Windows Service Exceptions Total";
            exceptionsCounter.CounterHelp = "The total number of Jallavik Windows Service Exceptions.";
            exceptionsCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(exceptionsCounter);

            CounterCreationData totalDatabaseWriteOperationsCounter = new CounterCreationData();
            // Counter names carry different prefixes, but they are only text. Whatever string
            // appears here must be repeated exactly as the CounterName of the matching field
            // below.
            totalDatabaseWriteOperationsCounter.CounterName = "EWS - Database Write Operations Total";
            totalDatabaseWriteOperationsCounter.CounterHelp = "The total number of database write operations performed by the Jallavik Windows service.";
            totalDatabaseWriteOperationsCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(totalDatabaseWriteOperationsCounter);

            CounterCreationData totalDatabaseReadOperations = new CounterCreationData();
            totalDatabaseReadOperations.CounterName = "EWS - Database Read Operations Total";
            totalDatabaseReadOperations.CounterHelp = "The total number of database read operations performed by the Jallavik Windows service.";
            totalDatabaseReadOperations.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(totalDatabaseReadOperations);

            CounterCreationData tempFilesDeletedCounter = new CounterCreationData();
            tempFilesDeletedCounter.CounterName = "File Sync - Temporary Files Deleted Total";
            tempFilesDeletedCounter.CounterHelp = "The total number of temporary files deleted by the EWS so far.";
            tempFilesDeletedCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(tempFilesDeletedCounter);

            // The counter name and help text speak of site files, while the matching field and
            // method are named for files indexed for hash code. The CounterName string is what
            // ties them together.
            CounterCreationData siteFilesIndexedForHashCodeCounter = new CounterCreationData();
            siteFilesIndexedForHashCodeCounter.CounterName = "File Sync - Site Files Indexed for Hash Code Total";
            siteFilesIndexedForHashCodeCounter.CounterHelp = "The total number of site files indexed for hash codes by the EWS so far.";
            siteFilesIndexedForHashCodeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(siteFilesIndexedForHashCodeCounter);

            // CompletedWork and TotalWork are written by value through the Set methods. Their help
            // text describes a proportion that a reader forms by dividing one by the other; the
            // category holds no fraction counter that computes it.
            CounterCreationData CompletedWorkCounter = new CounterCreationData();
            CompletedWorkCounter.CounterName = "File Sync - Completed Work on Initiating Server";
            CompletedWorkCounter.CounterHelp = "The counter indicates the amount of work completed out of the total work to be done.";
            CompletedWorkCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(CompletedWorkCounter);

            CounterCreationData TotalWorkCounter = new CounterCreationData();
            TotalWorkCounter.CounterName = "File Sync - Total Work on Initiating Server";
            TotalWorkCounter.CounterHelp = "This counter indicates the total work to be done by file sync.";
            TotalWorkCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(TotalWorkCounter);

            CounterCreationData AppliedChangeCounter = new CounterCreationData();
            AppliedChangeCounter.CounterName = "File Sync - Changes Applied (Total) on Initiating Server";
            AppliedChangeCounter.CounterHelp = "This counter is incremented when a file change has been applied";
            AppliedChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(AppliedChangeCounter);

            // By its registered help text, this counter rises once per directory, root included,
            // before that folder is examined. A pass over a root with two subfolders should
            // therefore add 3 here.
            CounterCreationData DetectingChangeCounter = new CounterCreationData();
            DetectingChangeCounter.CounterName = "File Sync - Detecting Changes (Total) on Initiating Server";
            DetectingChangeCounter.CounterHelp = "This counter is incremented for every directory during a change detection pass, including the root directory. This is incremented before change detection begins for that folder.";
            DetectingChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(DetectingChangeCounter);

            // This counter rises once per finished pass, unlike the per-directory Detecting
            // counter. If callers follow the help texts, the same pass over a root with two
            // subfolders adds 3 to Detecting but only 1 here.
            CounterCreationData DetectedChangeCounter = new CounterCreationData();
            DetectedChangeCounter.CounterName = "File Sync - Changes Detected (Total) on Initiating Server";
            DetectedChangeCounter.CounterHelp = "This counter is incremented when a change detection pass is complete.";
            DetectedChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(DetectedChangeCounter);

            // By its help text this counter rises periodically while a file copies, so it counts
            // progress steps, not files. A single large file may add many steps.
            CounterCreationData CopyingFileCounter = new CounterCreationData();
            CopyingFileCounter.CounterName = "File Sync - Copying File (Total) on Initiating Server";
            CopyingFileCounter.CounterHelp = "This counter is incremented periodically to show progress while a file is being copied.";
            CopyingFileCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(CopyingFileCounter);

            // Applying is meant to rise before a change is tried, and Applied after it has been
            // applied. By these texts, Applying minus Applied gives the changes tried but not
            // applied: readings of 10 and 8 leave 2.
            CounterCreationData ApplyingChangeCounter = new CounterCreationData();
            ApplyingChangeCounter.CounterName = "File Sync - Applying Changes (Total) on Initiating Server";
            ApplyingChangeCounter.CounterHelp = "This counter is incremented when a file change is about to be tried";
            ApplyingChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(ApplyingChangeCounter);

            // Upload calls and upload preview calls are separate counters with separate methods. A
            // preview does not add to the upload call total unless the caller reports both.
            CounterCreationData TotalFileUploadClientCallsCounter = new CounterCreationData();
            TotalFileUploadClientCallsCounter.CounterName = "File Sync - File Upload Calls (Total) from Initiating Server";
            TotalFileUploadClientCallsCounter.CounterHelp = "This counter indicates the total number of upload calls to the remote EWS server";
            TotalFileUploadClientCallsCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(TotalFileUploadClientCallsCounter);

            CounterCreationData TotalFileUploadClientPreviewCallsCounter = new CounterCreationData();
            TotalFileUploadClientPreviewCallsCounter.CounterName = "File Sync - File Upload Preview Calls (Total) from Initiating Server";
            TotalFileUploadClientPreviewCallsCounter.CounterHelp = "This counter indicates the total number of upload preview calls";
            TotalFileUploadClientPreviewCallsCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(TotalFileUploadClientPreviewCallsCounter);

            // The peer-server change counters reuse the initiating server's help texts word for
            // word. Only the counter names tell the two roles apart in a monitor.
            CounterCreationData peerServerLocalFileSyncDetectingChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncDetectingChangeCounter.CounterName = "File Sync - Detecting Changes (Total) on Peer Server";
            peerServerLocalFileSyncDetectingChangeCounter.CounterHelp = "This counter is incremented for every directory during a change detection pass, including the root directory. This is incremented before change detection begins for that folder.";
            peerServerLocalFileSyncDetectingChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncDetectingChangeCounter);

            CounterCreationData peerServerLocalFileSyncDetectedChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncDetectedChangeCounter.CounterName = "File Sync - Changes Detected (Total) on Peer Server";
            peerServerLocalFileSyncDetectedChangeCounter.CounterHelp = "This counter is incremented when a change detection pass is complete.";
            peerServerLocalFileSyncDetectedChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncDetectedChangeCounter);

            CounterCreationData peerServerLocalFileSyncCopyingFileCounter = new CounterCreationData();
            peerServerLocalFileSyncCopyingFileCounter.CounterName = "File Sync - Copying File (Total) on Peer Server";
            peerServerLocalFileSyncCopyingFileCounter.CounterHelp = "This counter is incremented periodically to show progress while a file is being copied.";
            peerServerLocalFileSyncCopyingFileCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncCopyingFileCounter);

            CounterCreationData peerServerLocalFileSyncApplyingChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncApplyingChangeCounter.CounterName = "File Sync - Applying Changes (Total) on Peer Server";
            peerServerLocalFileSyncApplyingChangeCounter.CounterHelp = "This counter is incremented when a file change is about to be tried";
            peerServerLocalFileSyncApplyingChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncApplyingChangeCounter);

            CounterCreationData peerServerLocalFileSyncAppliedChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncAppliedChangeCounter.CounterName = "File Sync - Changes Applied (Total) on Peer Server";
            peerServerLocalFileSyncAppliedChangeCounter.CounterHelp = "This counter is incremented when a file change has been applied";
            peerServerLocalFileSyncAppliedChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncAppliedChangeCounter);

            // The download and upload request counters are the only peer-server counters with no
            // initiating-server twin. Their closest counterparts are the initiating side's upload
            // calls and preview calls.
            CounterCreationData peerServerFileSyncTotalFileDownloadRequests = new CounterCreationData();
            peerServerFileSyncTotalFileDownloadRequests.CounterName = "File Sync - File Download Requests (Total) on Peer Server";
            peerServerFileSyncTotalFileDownloadRequests.CounterHelp = "The total number of file download requests on the peer server";
            peerServerFileSyncTotalFileDownloadRequests.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerFileSyncTotalFileDownloadRequests);

            CounterCreationData peerServerFileSyncTotalFileUploadRequests = new CounterCreationData();
            peerServerFileSyncTotalFileUploadRequests.CounterName = "File Sync - File Upload Requests (Total) on Peer Server";
            peerServerFileSyncTotalFileUploadRequests.CounterHelp = "The total number of file upload requests on the peer server";
            peerServerFileSyncTotalFileUploadRequests.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerFileSyncTotalFileUploadRequests);

            // Only CounterName links an entry to a field. Despite the peerServer local variable
            // names, this entry and the next describe counters named "from Initiating Server",
            // which InitializeStatePerformanceCounters opens as
            // _initiatingServerLocalFileSyncSkippedFileDetectedCounter and
            // _initiatingServerLocalFileSyncSkippedChangeCounter.
            CounterCreationData peerServerLocalFileSyncSkippedFileDetectedCounter = new CounterCreationData();
            peerServerLocalFileSyncSkippedFileDetectedCounter.CounterName = "File Sync - Files Skipped Change Detection (Total) from Initiating Server";
            peerServerLocalFileSyncSkippedFileDetectedCounter.CounterHelp = "This counter increments when a file or folder is not analyzed during change detection";
            peerServerLocalFileSyncSkippedFileDetectedCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncSkippedFileDetectedCounter);

            CounterCreationData peerServerLocalFileSyncSkippedChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncSkippedChangeCounter.CounterName = "File Sync - Changes Skipped (Total) from Initiating Server";
            peerServerLocalFileSyncSkippedChangeCounter.CounterHelp = "The counter increments when a change is skipped";
            peerServerLocalFileSyncSkippedChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncSkippedChangeCounter);

            // Its help text says the conflict counter covers conflicts found both locally and
            // remotely. Which of the two conflict counters rises depends on whether the caller
            // uses the initiating or the peer method.
            CounterCreationData initiatingServerFileSyncItemConflictCounter = new CounterCreationData();
            initiatingServerFileSyncItemConflictCounter.CounterName = "File Sync - Conflicts Detected (Total) from Initiating Server";
            initiatingServerFileSyncItemConflictCounter.CounterHelp = "This counter increments when a conflict is detected (locally or remotely)";
            initiatingServerFileSyncItemConflictCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(initiatingServerFileSyncItemConflictCounter);

            // The peer server's skipped and conflict entries use local names (SkippedDetectChange,
            // SkippedApplyChange) that differ from their fields. As above, the CounterName text
            // alone decides which field they feed.
            CounterCreationData peerServerLocalFileSyncSkippedDetectChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncSkippedDetectChangeCounter.CounterName = "File Sync - Files Skipped Change Detection (Total) from Peer Server";
            peerServerLocalFileSyncSkippedDetectChangeCounter.CounterHelp = "This counter increments when a file or folder is not analyzed during change detection";
            peerServerLocalFileSyncSkippedDetectChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncSkippedDetectChangeCounter);

            CounterCreationData peerServerLocalFileSyncSkippedApplyChangeCounter = new CounterCreationData();
            peerServerLocalFileSyncSkippedApplyChangeCounter.CounterName = "File Sync - Changes Skipped (Total) from Peer Server";
            peerServerLocalFileSyncSkippedApplyChangeCounter.CounterHelp = "The counter increments when a change is skipped";
            peerServerLocalFileSyncSkippedApplyChangeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerLocalFileSyncSkippedApplyChangeCounter);

            CounterCreationData peerServerFileSyncItemConflictCounter = new CounterCreationData();
            peerServerFileSyncItemConflictCounter.CounterName = "File Sync - Conflicts Detected (Total) from Peer Server";
            peerServerFileSyncItemConflictCounter.CounterHelp = "This counter increments when a conflict is detected (locally or remotely)";
            peerServerFileSyncItemConflictCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(peerServerFileSyncItemConflictCounter);

            // This counter rises only when callers invoke IncrementRemoteWCFCallsMadeCounter. Any
            // remote call made without it goes uncounted.
            CounterCreationData remoteWCFCallsMadeCounter = new CounterCreationData();
            remoteWCFCallsMadeCounter.CounterName = "eSync - Total Number of Remote WCF calls made from the service";
            remoteWCFCallsMadeCounter.CounterHelp = "The total number of remote WCF calls initiated from the service";
            remoteWCFCallsMadeCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(remoteWCFCallsMadeCounter);
            CounterCreationData totalTimersCounter = new CounterCreationData();
            // The help text calls these values approximate because they hold whatever increments
            // minus decrements callers have reported, not a count read from the runtime. A timer
            // or thread that ends without its Decrement call stays counted.
            totalTimersCounter.CounterName = "EWS - Approximate Total Number of Timers alive currently";
            totalTimersCounter.CounterHelp = "The approximate total number of timer objects currently alive within the service";
            totalTimersCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(totalTimersCounter);
            CounterCreationData totalThreadsCounter = new CounterCreationData();
            totalThreadsCounter.CounterName = "EWS - Approximate Total Number of Threads alive currently";
            totalThreadsCounter.CounterHelp = "The approximate total number of threads currently alive within the service.";
            totalThreadsCounter.CounterType = PerformanceCounterType.NumberOfItems64;
            counters.Add(totalThreadsCounter);
        }

        /// <summary>
        /// Opens one writable PerformanceCounter per definition. MachineName "." means the local
        /// computer. ReadOnly false is required because Increment, Decrement and writes to RawValue
        /// throw InvalidOperationException on a read-only instance. There is no try/catch here, so
        /// an exception from a missing category or counter name goes to the caller and leaves every
        /// field after the failing one null.
        /// </summary>
        protected override void InitializeStatePerformanceCounters()
        {
            // Create total exceptions performance counter.
            this._totalExceptions = new PerformanceCounter();
            // Properties are set one by one on a parameterless instance. The counter is bound to
            // the category and name when the RawValue write at the end of the block first touches
            // it, so a mismatch surfaces on that write.
            this._totalExceptions.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._totalExceptions.CounterName = "Jallavik Windows Service Exceptions Total";
            this._totalExceptions.MachineName = ".";
            this._totalExceptions.ReadOnly = false;
            // Writing RawValue replaces the value that every reader of this counter on the machine
            // sees. Starting at 0 here therefore also clears anything already recorded under this
            // counter name.
            this._totalExceptions.RawValue = 0;

            // Create database write operations performance counter.
            this._totalDatabaseWriteOperations = new PerformanceCounter();
            this._totalDatabaseWriteOperations.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._totalDatabaseWriteOperations.CounterName = "EWS - Database Write Operations Total";
            this._totalDatabaseWriteOperations.MachineName = ".";
            this._totalDatabaseWriteOperations.ReadOnly = false;
            this._totalDatabaseWriteOperations.RawValue = 0;

            // Create database read operations performance counter.
            this._totalDatabaseReadOperations = new PerformanceCounter();
            this._totalDatabaseReadOperations.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._totalDatabaseReadOperations.CounterName = "EWS - Database Read Operations Total";
            this._totalDatabaseReadOperations.MachineName = ".";
            this._totalDatabaseReadOperations.ReadOnly = false;
            this._totalDatabaseReadOperations.RawValue = 0;

            // Create temp files deleted performance counter.
            this._totalTempFilesDeleted = new PerformanceCounter();
            this._totalTempFilesDeleted.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._totalTempFilesDeleted.CounterName = "File Sync - Temporary Files Deleted Total";
            this._totalTempFilesDeleted.MachineName = ".";
            this._totalTempFilesDeleted.ReadOnly = false;
            this._totalTempFilesDeleted.RawValue = 0;

            // Create Site Files Indexed For HashCode PerformanceCounter
            this._totalFilesIndexedForHashCode = new PerformanceCounter();
            // The counter is bound by name as in the other blocks; this name must match the
            // site-files entry in AddCounterCreationData even though the field is named for hash
            // codes.
            this._totalFilesIndexedForHashCode.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._totalFilesIndexedForHashCode.CounterName = "File Sync - Site Files Indexed for Hash Code Total";
            this._totalFilesIndexedForHashCode.MachineName = ".";
            this._totalFilesIndexedForHashCode.ReadOnly = false;
            this._totalFilesIndexedForHashCode.RawValue = 0;

            // Initiating server counters
            // Create a CompletedWork Counter
            this._initiatingServerLocalFileSyncCompletedWork = new PerformanceCounter();
            this._initiatingServerLocalFileSyncCompletedWork.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncCompletedWork.CounterName = "File Sync - Completed Work on Initiating Server";
            this._initiatingServerLocalFileSyncCompletedWork.MachineName = ".";
            this._initiatingServerLocalFileSyncCompletedWork.ReadOnly = false;
            this._initiatingServerLocalFileSyncCompletedWork.RawValue = 0;

            // Create a Total Work Counter
            this._initiatingServerLocalFileSyncTotalWork = new PerformanceCounter();
            this._initiatingServerLocalFileSyncTotalWork.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncTotalWork.CounterName = "File Sync - Total Work on Initiating Server";
            this._initiatingServerLocalFileSyncTotalWork.MachineName = ".";
            this._initiatingServerLocalFileSyncTotalWork.ReadOnly = false;
            this._initiatingServerLocalFileSyncTotalWork.RawValue = 0;

            // The change counters are opened in field order after the work pair. Order has no
            // effect on which counter each field reaches, because every instance is opened by
            // name.
            this._initiatingServerLocalFileSyncAppliedChangeCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncAppliedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncAppliedChangeCounter.CounterName = "File Sync - Changes Applied (Total) on Initiating Server";
            this._initiatingServerLocalFileSyncAppliedChangeCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncAppliedChangeCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncAppliedChangeCounter.RawValue = 0;

            this._initiatingServerLocalFileSyncDetectingChangeCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncDetectingChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncDetectingChangeCounter.CounterName = "File Sync - Detecting Changes (Total) on Initiating Server";
            this._initiatingServerLocalFileSyncDetectingChangeCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncDetectingChangeCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncDetectingChangeCounter.RawValue = 0;

            this._initiatingServerLocalFileSyncDetectedChangeCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncDetectedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncDetectedChangeCounter.CounterName = "File Sync - Changes Detected (Total) on Initiating Server";
            this._initiatingServerLocalFileSyncDetectedChangeCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncDetectedChangeCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncDetectedChangeCounter.RawValue = 0;

            this._initiatingServerLocalFileSyncCopyingFileCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncCopyingFileCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncCopyingFileCounter.CounterName = "File Sync - Copying File (Total) on Initiating Server";
            this._initiatingServerLocalFileSyncCopyingFileCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncCopyingFileCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncCopyingFileCounter.RawValue = 0;

            this._initiatingServerLocalFileSyncApplyingChangeCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncApplyingChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncApplyingChangeCounter.CounterName = "File Sync - Applying Changes (Total) on Initiating Server";
            this._initiatingServerLocalFileSyncApplyingChangeCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncApplyingChangeCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncApplyingChangeCounter.RawValue = 0;

            // The upload and preview call counters live on the initiating side. Their names say
            // "from Initiating Server", and nothing here ties them to the peer server's upload
            // request counter.
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls = new PerformanceCounter();
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.CounterName = "File Sync - File Upload Calls (Total) from Initiating Server";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.MachineName = ".";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.ReadOnly = false;
            this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.RawValue = 0;

            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls = new PerformanceCounter();
            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.CounterName = "File Sync - File Upload Preview Calls (Total) from Initiating Server";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.MachineName = ".";
            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.ReadOnly = false;
            this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.RawValue = 0;

            // Peer server counters
            this._peerServerLocalFileSyncDetectingChangeCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncDetectingChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncDetectingChangeCounter.CounterName = "File Sync - Detecting Changes (Total) on Peer Server";
            this._peerServerLocalFileSyncDetectingChangeCounter.MachineName = ".";
            this._peerServerLocalFileSyncDetectingChangeCounter.ReadOnly = false;
            this._peerServerLocalFileSyncDetectingChangeCounter.RawValue = 0;

            this._peerServerLocalFileSyncDetectedChangeCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncDetectedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncDetectedChangeCounter.CounterName = "File Sync - Changes Detected (Total) on Peer Server";
            this._peerServerLocalFileSyncDetectedChangeCounter.MachineName = ".";
            this._peerServerLocalFileSyncDetectedChangeCounter.ReadOnly = false;
            this._peerServerLocalFileSyncDetectedChangeCounter.RawValue = 0;

            this._peerServerLocalFileSyncCopyingFileCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncCopyingFileCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncCopyingFileCounter.CounterName = "File Sync - Copying File (Total) on Peer Server";
            this._peerServerLocalFileSyncCopyingFileCounter.MachineName = ".";
            this._peerServerLocalFileSyncCopyingFileCounter.ReadOnly = false;
            this._peerServerLocalFileSyncCopyingFileCounter.RawValue = 0;

            this._peerServerLocalFileSyncApplyingChangeCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncApplyingChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncApplyingChangeCounter.CounterName = "File Sync - Applying Changes (Total) on Peer Server";
            this._peerServerLocalFileSyncApplyingChangeCounter.MachineName = ".";
            this._peerServerLocalFileSyncApplyingChangeCounter.ReadOnly = false;
            this._peerServerLocalFileSyncApplyingChangeCounter.RawValue = 0;

            this._peerServerLocalFileSyncAppliedChangeCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncAppliedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncAppliedChangeCounter.CounterName = "File Sync - Changes Applied (Total) on Peer Server";
            this._peerServerLocalFileSyncAppliedChangeCounter.MachineName = ".";
            this._peerServerLocalFileSyncAppliedChangeCounter.ReadOnly = false;
            this._peerServerLocalFileSyncAppliedChangeCounter.RawValue = 0;

            this._peerServerFileSyncTotalFileDownloadRequests = new PerformanceCounter();
            this._peerServerFileSyncTotalFileDownloadRequests.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerFileSyncTotalFileDownloadRequests.CounterName = "File Sync - File Download Requests (Total) on Peer Server";
            this._peerServerFileSyncTotalFileDownloadRequests.MachineName = ".";
            this._peerServerFileSyncTotalFileDownloadRequests.ReadOnly = false;
            this._peerServerFileSyncTotalFileDownloadRequests.RawValue = 0;

            this._peerServerFileSyncTotalFileUploadRequests = new PerformanceCounter();
            this._peerServerFileSyncTotalFileUploadRequests.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerFileSyncTotalFileUploadRequests.CounterName = "File Sync - File Upload Requests (Total) on Peer Server";
            this._peerServerFileSyncTotalFileUploadRequests.MachineName = ".";
            this._peerServerFileSyncTotalFileUploadRequests.ReadOnly = false;
            this._peerServerFileSyncTotalFileUploadRequests.RawValue = 0;

            // The initiating server's skipped and conflict counters are opened after the peer
            // download and upload counters, out of field order. This is harmless, because each
            // instance is opened by name.
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.CounterName = "File Sync - Files Skipped Change Detection (Total) from Initiating Server";
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.RawValue = 0;

            this._initiatingServerLocalFileSyncSkippedChangeCounter = new PerformanceCounter();
            this._initiatingServerLocalFileSyncSkippedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerLocalFileSyncSkippedChangeCounter.CounterName = "File Sync - Changes Skipped (Total) from Initiating Server";
            this._initiatingServerLocalFileSyncSkippedChangeCounter.MachineName = ".";
            this._initiatingServerLocalFileSyncSkippedChangeCounter.ReadOnly = false;
            this._initiatingServerLocalFileSyncSkippedChangeCounter.RawValue = 0;

            this._initiatingServerFileSyncItemConflictCounter = new PerformanceCounter();
            this._initiatingServerFileSyncItemConflictCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._initiatingServerFileSyncItemConflictCounter.CounterName = "File Sync - Conflicts Detected (Total) from Initiating Server";
            this._initiatingServerFileSyncItemConflictCounter.MachineName = ".";
            this._initiatingServerFileSyncItemConflictCounter.ReadOnly = false;
            this._initiatingServerFileSyncItemConflictCounter.RawValue = 0;

            // These blocks open the counters whose definitions use the SkippedDetectChange and
            // SkippedApplyChange local names. The "from Peer Server" counter names are what
            // connect the two.
            this._peerServerLocalFileSyncSkippedFileDetectedCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncSkippedFileDetectedCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncSkippedFileDetectedCounter.CounterName = "File Sync - Files Skipped Change Detection (Total) from Peer Server";
            this._peerServerLocalFileSyncSkippedFileDetectedCounter.MachineName = ".";
            this._peerServerLocalFileSyncSkippedFileDetectedCounter.ReadOnly = false;
            this._peerServerLocalFileSyncSkippedFileDetectedCounter.RawValue = 0;

            this._peerServerLocalFileSyncSkippedChangeCounter = new PerformanceCounter();
            this._peerServerLocalFileSyncSkippedChangeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerLocalFileSyncSkippedChangeCounter.CounterName = "File Sync - Changes Skipped (Total) from Peer Server";
            this._peerServerLocalFileSyncSkippedChangeCounter.MachineName = ".";
            this._peerServerLocalFileSyncSkippedChangeCounter.ReadOnly = false;
            this._peerServerLocalFileSyncSkippedChangeCounter.RawValue = 0;

            this._peerServerFileSyncItemConflictCounter = new PerformanceCounter();
            this._peerServerFileSyncItemConflictCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._peerServerFileSyncItemConflictCounter.CounterName = "File Sync - Conflicts Detected (Total) from Peer Server";
            this._peerServerFileSyncItemConflictCounter.MachineName = ".";
            this._peerServerFileSyncItemConflictCounter.ReadOnly = false;
            this._peerServerFileSyncItemConflictCounter.RawValue = 0;

            // The WCF calls counter is opened here like the others; it starts at 0 and only rises.
            this._remoteWCFCallsMadeCounter = new PerformanceCounter();
            this._remoteWCFCallsMadeCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._remoteWCFCallsMadeCounter.CounterName = "eSync - Total Number of Remote WCF calls made from the service";
            this._remoteWCFCallsMadeCounter.MachineName = ".";
            this._remoteWCFCallsMadeCounter.ReadOnly = false;
            this._remoteWCFCallsMadeCounter.RawValue = 0;

            // The timers and threads counters start at 0, so their level only reflects objects
            // reported after this point. A Decrement for a timer or thread that existed before
            // this call can drive the value below zero.
            this._numberOfTimersCreatedCounter = new PerformanceCounter();
            this._numberOfTimersCreatedCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._numberOfTimersCreatedCounter.CounterName = "EWS - Approximate Total Number of Timers alive currently";
            this._numberOfTimersCreatedCounter.MachineName = ".";
            this._numberOfTimersCreatedCounter.ReadOnly = false;
            this._numberOfTimersCreatedCounter.RawValue = 0;

            this._numberOfThreadsCreatedCounter = new PerformanceCounter();
            this._numberOfThreadsCreatedCounter.CategoryName = "Jallavik Windows Service - Performance Counters";
            this._numberOfThreadsCreatedCounter.CounterName = "EWS - Approximate Total Number of Threads alive currently";
            this._numberOfThreadsCreatedCounter.MachineName = ".";
            this._numberOfThreadsCreatedCounter.ReadOnly = false;
            this._numberOfThreadsCreatedCounter.RawValue = 0;
        }

        /// <summary>
        /// Resets all performance counters tracked by this implementation.
        /// </summary>
        public override void Initialize()
        {
            // All thirty counters are zeroed inside one try block. If any assignment throws, for
            // example because a field is still null, the counters listed after it keep their
            // values. The empty catch sets no flag, unlike the single-counter methods.
            try
            {
                this._totalExceptions.RawValue = 0;

                // This only writes RawValue on instances that already exist, so it creates nothing
                // and can be called repeatedly. The failure flags are left untouched, so a method
                // that has already failed stays flagged after a reset.
                this._totalDatabaseWriteOperations.RawValue = 0;
                this._totalDatabaseReadOperations.RawValue = 0;
                this._totalTempFilesDeleted.RawValue = 0;
                this._totalFilesIndexedForHashCode.RawValue = 0;

                // The Set-based work counters return to 0 as well. After a reset a monitor shows 0
                // of 0 until SetInitiatingServerLocalFileSyncTotalWork is called again.
                this._initiatingServerLocalFileSyncCompletedWork.RawValue = 0;
                this._initiatingServerLocalFileSyncTotalWork.RawValue = 0;
                this._initiatingServerLocalFileSyncAppliedChangeCounter.RawValue = 0;
                this._initiatingServerLocalFileSyncDetectingChangeCounter.RawValue = 0;
                this._initiatingServerLocalFileSyncDetectedChangeCounter.RawValue = 0;
                this._initiatingServerLocalFileSyncCopyingFileCounter.RawValue = 0;
                this._initiatingServerLocalFileSyncApplyingChangeCounter.RawValue = 0;
                this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.RawValue = 0;
                this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.RawValue = 0;
                this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.RawValue = 0;
                this._initiatingServerLocalFileSyncSkippedChangeCounter.RawValue = 0;
                this._initiatingServerFileSyncItemConflictCounter.RawValue = 0;

                // Peer server related counters
                this._remoteWCFCallsMadeCounter.RawValue = 0;
                this._numberOfTimersCreatedCounter.RawValue = 0;
                this._numberOfThreadsCreatedCounter.RawValue = 0;
                this._peerServerLocalFileSyncDetectingChangeCounter.RawValue = 0;
                this._peerServerLocalFileSyncDetectedChangeCounter.RawValue = 0;
                this._peerServerLocalFileSyncCopyingFileCounter.RawValue = 0;
                this._peerServerLocalFileSyncApplyingChangeCounter.RawValue = 0;
                this._peerServerLocalFileSyncAppliedChangeCounter.RawValue = 0;
                this._peerServerFileSyncTotalFileDownloadRequests.RawValue = 0;
                this._peerServerFileSyncTotalFileUploadRequests.RawValue = 0;
                this._peerServerLocalFileSyncSkippedFileDetectedCounter.RawValue = 0;
                this._peerServerLocalFileSyncSkippedChangeCounter.RawValue = 0;
                this._peerServerFileSyncItemConflictCounter.RawValue = 0;
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
            }
        }

        /// <summary>
        /// Overwrites the completed-work counter with the given value instead of incrementing it,
        /// so callers pass the running total: reporting 10 and then 25 shows 25, not 35. The write
        /// happens only when CanSetOrIncrementPerformanceCounter returns true for this method's
        /// flag and message. An exception from the write is swallowed and marks the flag, so the
        /// caller carries on without the counter.
        /// </summary>
        public void SetInitiatingServerLocalFileSyncCompletedWork(long work)
        {
            try
            {
                // The flag is passed by reference so the base-class gate can read it and change
                // it. The message names the operation being guarded.
                if (this.CanSetOrIncrementPerformanceCounter(ref this.setInitiatingServerLocalFileSyncCompletedWorkFailed, "Failed to set InitiatingServerLocalFileSyncCompletedWork."))
                {
                    // No check limits the value: zero and negative numbers are stored as given,
                    // and a completed value larger than the total is stored unchanged.
                    this._initiatingServerLocalFileSyncCompletedWork.RawValue = work;
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.setInitiatingServerLocalFileSyncCompletedWorkFailed = true;
            }
        }


        /// <summary>
        /// Sets the total paired with SetInitiatingServerLocalFileSyncCompletedWork. The two
        /// methods have separate flags, so a failure in one leaves the other working. If the total
        /// is written as 0, a reader dividing completed by total gets no meaningful ratio.
        /// </summary>
        public void SetInitiatingServerLocalFileSyncTotalWork(long work)
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.setInitiatingServerLocalFileSyncTotalWorkFailed, "Failed to set InitiatingServerLocalFileSyncTotalWork."))
                {
                    this._initiatingServerLocalFileSyncTotalWork.RawValue = work;
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.setInitiatingServerLocalFileSyncTotalWorkFailed = true;
            }
        }

        /// <summary>
        /// Overrides the base-class hook, so a call through a BasePerformanceCounter reference
        /// dispatches here. IncrementExceptionsGenerated forwards here too, so both names share one
        /// counter and one flag.
        /// </summary>
        public override void IncrementTotalExceptions()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementTotalExceptionsFailed, "Failed to execute IncrementTotalExceptions()."))
                {
                    // Increment adds one relative to the stored value, so simultaneous callers
                    // each add their one instead of overwriting each other as a RawValue write
                    // would.
                    this._totalExceptions.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementTotalExceptionsFailed = true;
            }
        }

        /// <summary>
        /// Called once per deleted temporary file. The counter has no Decrement method, so its
        /// value is a total since the last zeroing by InitializeStatePerformanceCounters or
        /// Initialize.
        /// </summary>
        public void IncrementTotalTempFilesDeleted()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementTotalTempFilesDeletedFailed, "Failed to increment IncrementTotalTempFilesDeleted()."))
                {
                    this._totalTempFilesDeleted.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementTotalTempFilesDeletedFailed = true;
            }
        }

        /// <summary>
        /// The same gate-then-increment pattern as the other counters, writing the counter named
        /// for site files indexed for hash code. Its flag is the only failure flag declared without
        /// an explicit initializer among the first group.
        /// </summary>
        public void IncrementTotalFilesIndexedForHashCode()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementTotalFilesIndexedForHashCodeFailed, "Failed to increment IncrementTotalFilesIndexedForHashCode()."))
                {
                    this._totalFilesIndexedForHashCode.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementTotalFilesIndexedForHashCodeFailed = true;
            }
        }

        /// <summary>
        /// Increments the counter for changes applied on the initiating server. It pairs with
        /// IncrementInitiatingServerLocalFileSyncApplyingChangeCounter, and the two keep separate
        /// flags, so a failing Applied counter does not stop Applying from counting.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncAppliedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncAppliedChangeCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncAppliedChangeCounter()."))
                {
                    this._initiatingServerLocalFileSyncAppliedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncAppliedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// Meant to be called once per directory before it is examined, root included. Each call
        /// adds exactly one, so the caller decides what counts as a step.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncDetectingChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncDetectingChangeCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncDetectingChangeCounter()."))
                {
                    this._initiatingServerLocalFileSyncDetectingChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncDetectingChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// Meant to be called once per completed detection pass, giving a per-pass total alongside
        /// the per-directory Detecting counter.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncDetectedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncDetectedChangeCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncDetectedChangeCounter()."))
                {
                    this._initiatingServerLocalFileSyncDetectedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncDetectedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// A progress counter: callers may invoke it several times for one file copy, so its value
        /// is not a file count.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncCopyingFileCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncCopyingFileCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncCopyingFileCounter()."))
                {
                    this._initiatingServerLocalFileSyncCopyingFileCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncCopyingFileCounterFailed = true;
            }
        }

        /// <summary>
        /// Meant to be called before a change is tried. Changes that are tried but never applied
        /// show up as the gap between this counter and the Applied counter.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncApplyingChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncApplyingChangeCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncApplyingChangeCounter()."))
                {
                    this._initiatingServerLocalFileSyncApplyingChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncApplyingChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// Counts upload calls sent from the initiating server. It is independent of the peer
        /// server's upload request counter, which is incremented through its own method.
        /// </summary>
        public void IncrementInitiatingServerRemoteFileSyncTotalFileUploadClientCalls()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerRemoteFileSyncTotalFileUploadClientCallsFailed, "Failed to increment IncrementInitiatingServerRemoteFileSyncTotalFileUploadClientCalls()."))
                {
                    this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerRemoteFileSyncTotalFileUploadClientCallsFailed = true;
            }
        }

        /// <summary>
        /// Counts upload preview calls separately from upload calls. Its own flag means a failure
        /// here leaves upload call counting untouched.
        /// </summary>
        public void IncrementInitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCallsFailed, "Failed to increment IncrementInitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls()."))
                {
                    this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCallsFailed = true;
            }
        }

        /// <summary>
        /// The peer-side twin of the initiating server's Detecting method. It writes a different
        /// counter and flag, so one role failing does not stop the other from reporting.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncDetectingChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncDetectingChangeCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncDetectingChangeCounter()."))
                {
                    this._peerServerLocalFileSyncDetectingChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncDetectingChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side twin of the Detected method, with the same once-per-pass meaning from its
        /// help text.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncDetectedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncDetectedChangeCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncDetectedChangeCounter()."))
                {
                    this._peerServerLocalFileSyncDetectedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncDetectedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side copy progress counter. As on the initiating side, several calls may belong
        /// to one file.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncCopyingFileCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncCopyingFileCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncCopyingFileCounter()."))
                {
                    this._peerServerLocalFileSyncCopyingFileCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncCopyingFileCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side Applying counter, meant to be called before a change is tried on the peer
        /// server.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncApplyingChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncApplyingChangeCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncApplyingChangeCounter()."))
                {
                    this._peerServerLocalFileSyncApplyingChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncApplyingChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side Applied counter. Read together with the peer Applying counter, the
        /// difference gives the peer's tried-but-not-applied changes.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncAppliedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncAppliedChangeCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncAppliedChangeCounter()."))
                {
                    this._peerServerLocalFileSyncAppliedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncAppliedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// Counts download requests received on the peer server. No method decreases it, so it only
        /// grows between resets.
        /// </summary>
        public void IncrementPeerServerFileSyncTotalFileDownloadRequests()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerFileSyncTotalFileDownloadRequestsFailed, "Failed to increment IncrementPeerServerFileSyncTotalFileDownloadRequests()."))
                {
                    this._peerServerFileSyncTotalFileDownloadRequests.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerFileSyncTotalFileDownloadRequestsFailed = true;
            }
        }

        /// <summary>
        /// Counts upload requests received on the peer server, separately from the downloads, each
        /// with its own flag and message.
        /// </summary>
        public void IncrementPeerServerFileSyncTotalFileUploadRequests()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerFileSyncTotalFileUploadRequestsFailed, "Failed to increment IncrementPeerServerFileSyncTotalFileUploadRequests()."))
                {
                    this._peerServerFileSyncTotalFileUploadRequests.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerFileSyncTotalFileUploadRequestsFailed = true;
            }
        }

        /// <summary>
        /// Writes the initiating-side skipped detection counter, whose definition was added under a
        /// peerServer-named local variable in AddCounterCreationData.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncSkippedFileDetectedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncSkippedFileDetectedCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncSkippedFileDetectedCounter()."))
                {
                    this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncSkippedFileDetectedCounterFailed = true;
            }
        }

        /// <summary>
        /// Writes the initiating-side skipped change counter, which is likewise defined under a
        /// peerServer-named local variable.
        /// </summary>
        public void IncrementInitiatingServerLocalFileSyncSkippedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerLocalFileSyncSkippedChangeCounterFailed, "Failed to increment IncrementInitiatingServerLocalFileSyncSkippedChangeCounter()."))
                {
                    this._initiatingServerLocalFileSyncSkippedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerLocalFileSyncSkippedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// Counts conflicts found by the initiating server. Its help text counts both local and
        /// remote conflicts in this single counter.
        /// </summary>
        public void IncrementInitiatingServerFileSyncItemConflictCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementInitiatingServerFileSyncItemConflictCounterFailed, "Failed to increment IncrementInitiatingServerFileSyncItemConflictCounter()."))
                {
                    this._initiatingServerFileSyncItemConflictCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementInitiatingServerFileSyncItemConflictCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side skipped detection counter, defined under the SkippedDetectChange local
        /// name but matched by its "from Peer Server" counter name.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncSkippedFileDetectedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncSkippedFileDetectedCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncSkippedFileDetectedCounter()."))
                {
                    this._peerServerLocalFileSyncSkippedFileDetectedCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncSkippedFileDetectedCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side skipped change counter, defined under the SkippedApplyChange local name.
        /// </summary>
        public void IncrementPeerServerLocalFileSyncSkippedChangeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerLocalFileSyncSkippedChangeCounterFailed, "Failed to increment IncrementPeerServerLocalFileSyncSkippedChangeCounter()."))
                {
                    this._peerServerLocalFileSyncSkippedChangeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerLocalFileSyncSkippedChangeCounterFailed = true;
            }
        }

        /// <summary>
        /// The peer-side conflict counter. A conflict reported here is not added to the initiating
        /// server's conflict counter.
        /// </summary>
        public void IncrementPeerServerFileSyncItemConflictCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementPeerServerFileSyncItemConflictCounterFailed, "Failed to increment IncrementPeerServerFileSyncItemConflictCounter()."))
                {
                    this._peerServerFileSyncItemConflictCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementPeerServerFileSyncItemConflictCounterFailed = true;
            }
        }

        /// <summary>
        /// Counts outbound remote WCF calls. Each call adds one; no method reduces it.
        /// </summary>
        public void IncrementRemoteWCFCallsMadeCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementRemoteWCFCallsMadeCounterFailed, "Failed to increment IncrementRemoteWCFCallsMadeCounter()."))
                {
                    this._remoteWCFCallsMadeCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementRemoteWCFCallsMadeCounterFailed = true;
            }
        }

        /// <summary>
        /// Raises the timers level by one. Each call should be balanced by
        /// DecrementNumberOfTimersCreatedCounter when that timer ends, or the level only grows.
        /// </summary>
        public void IncrementNumberOfTimersCreatedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementNumberOfTimersCreatedCounterFailed, "Failed to increment IncrementNumberOfTimersCreatedCounter()."))
                {
                    this._numberOfTimersCreatedCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementNumberOfTimersCreatedCounterFailed = true;
            }
        }

        /// <summary>
        /// Uses its own flag, separate from the increment method's, even though both touch the same
        /// counter. Decrement subtracts one and nothing stops it at zero, so an unmatched call
        /// after a reset gives -1.
        /// </summary>
        public void DecrementNumberOfTimersCreatedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.decrementNumberOfTimersCreatedCounterFailed, "Failed to increment DecrementNumberOfTimersCreatedCounter()."))
                {
                    this._numberOfTimersCreatedCounter.Decrement();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.decrementNumberOfTimersCreatedCounterFailed = true;
            }
        }

        /// <summary>
        /// Raises the threads level by one, to be balanced by
        /// DecrementNumberOfThreadsCreatedCounter when the thread ends.
        /// </summary>
        public void IncrementNumberOfThreadsCreatedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementNumberOfThreadsCreatedCounterFailed, "Failed to increment IncrementNumberOfThreadsCreatedCounter()."))
                {
                    this._numberOfThreadsCreatedCounter.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementNumberOfThreadsCreatedCounterFailed = true;
            }
        }

        /// <summary>
        /// Lowers the threads level by one under its own flag. Failures here do not affect
        /// IncrementNumberOfThreadsCreatedCounter.
        /// </summary>
        public void DecrementNumberOfThreadsCreatedCounter()
        {
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.decrementNumberOfThreadsCreatedCounterFailed, "Failed to increment DecrementNumberOfThreadsCreatedCounter()."))
                {
                    this._numberOfThreadsCreatedCounter.Decrement();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.decrementNumberOfThreadsCreatedCounterFailed = true;
            }
        }

        #region Properties

        /// <summary>
        /// Nothing in this class sets _default back to null, Dispose included, so the branch does
        /// not run here. Every caller gets the instance built at type initialization, even after it
        /// has been disposed.
        /// </summary>
        public static JallavikWinServicePerfCounters Default
        {
            get
            {
                if (_default == null)
                {
                    _default = new JallavikWinServicePerfCounters();
                }
                return _default;
            }
        }

        #endregion

       

        #region Public Methods

        /// <summary>
        /// Increments the total exceptions
        /// </summary>
        public void IncrementExceptionsGenerated()
        {
            // Adds no behaviour of its own: it reaches the same counter, flag and gate as
            // IncrementTotalExceptions.
            this.IncrementTotalExceptions();
        }

        /// <summary>
        /// Increments the total database write operations.
        /// </summary>
        public void IncrementTotalDatabaseWriteOperations()
        {
            // Follows the same pattern as the overridden exception method, but it is not an
            // override and is reachable only through this class.
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementTotalDatabaseWriteOperationsFailed, "Failed to execute IncrementTotalDatabaseWriteOperations()."))
                {
                    this._totalDatabaseWriteOperations.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementTotalDatabaseWriteOperationsFailed = true;
            }
        }


        /// <summary>
        /// Increments the total database read operations.
        /// </summary>
        public void IncrementTotalDatabaseReadOperations()
        {
            // The read operations counter has its own flag, so a failure while counting reads
            // leaves write counting untouched.
            try
            {
                if (this.CanSetOrIncrementPerformanceCounter(ref this.incrementTotalDatabaseReadOperationsFailed, "Failed to execute IncrementTotalDatabaseReadOperations()."))
                {
                    this._totalDatabaseReadOperations.Increment();
                }
            }
            catch
            {
                // Do not allow exceptions to halt the application execution order.
                this.incrementTotalDatabaseReadOperationsFailed = true;
            }
        }

        /// <summary>
        /// Releases every PerformanceCounter that was opened, skipping the ones still null because
        /// InitializeStatePerformanceCounters never ran or stopped partway. Fields are not cleared,
        /// and Default keeps handing out this instance, so a later Set or Increment reaches a
        /// disposed counter; if that throws, the method's catch sets its flag. Disposing does not
        /// delete the category or its counter definitions from the machine.
        /// </summary>
        public void Dispose()
        {
            // From a memory standpoint, these performance counters are not cleaned up unless garbage collection
            // is allowed to pick them at will.  This is done to clean them up explicitly as soon as we are done
            // with them.
            if (this._totalExceptions!=null)
            {
                // Each Dispose call has its own null guard but no try/catch, so an exception from
                // one leaves every counter after it undisposed.
                this._totalExceptions.Dispose();
            }
            if (this._totalDatabaseWriteOperations!=null)
            {
                this._totalDatabaseWriteOperations.Dispose();
            }
            if (this._totalDatabaseReadOperations!=null)
            {
                this._totalDatabaseReadOperations.Dispose();
            }
            if (this._totalTempFilesDeleted != null)
            {
                this._totalTempFilesDeleted.Dispose();
            }
            if (this._totalFilesIndexedForHashCode != null)
            {
                this._totalFilesIndexedForHashCode.Dispose();
            }
            // Initiating server related counters
            if (this._initiatingServerLocalFileSyncCompletedWork != null)
            {
                // The initiating-server counters are released in field order. Releasing them in
                // any order would free the same set, because no counter depends on another.
                this._initiatingServerLocalFileSyncCompletedWork.Dispose();
            }
            if (this._initiatingServerLocalFileSyncTotalWork != null)
            {
                this._initiatingServerLocalFileSyncTotalWork.Dispose();
            }
            if (this._initiatingServerLocalFileSyncAppliedChangeCounter != null)
            {
                this._initiatingServerLocalFileSyncAppliedChangeCounter.Dispose();
            }
            if (this._initiatingServerLocalFileSyncDetectingChangeCounter != null)
            {
                this._initiatingServerLocalFileSyncDetectingChangeCounter.Dispose();
            }
            if (this._initiatingServerLocalFileSyncDetectedChangeCounter != null)
            {
                this._initiatingServerLocalFileSyncDetectedChangeCounter.Dispose();
            }
            if (this._initiatingServerLocalFileSyncCopyingFileCounter != null)
            {
                this._initiatingServerLocalFileSyncCopyingFileCounter.Dispose();
            }
            if (this._initiatingServerLocalFileSyncApplyingChangeCounter != null)
            {
                this._initiatingServerLocalFileSyncApplyingChangeCounter.Dispose();
            }
            if (this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls != null)
            {
                this._initiatingServerRemoteFileSyncTotalFileUploadClientCalls.Dispose();
            }
            if (this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls != null)
            {
                this._initiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls.Dispose();
            }
            if (this._initiatingServerLocalFileSyncSkippedFileDetectedCounter != null)
            {
                this._initiatingServerLocalFileSyncSkippedFileDetectedCounter.Dispose();
            }
            if (this._initiatingServerLocalFileSyncSkippedChangeCounter != null)
            {
                this._initiatingServerLocalFileSyncSkippedChangeCounter.Dispose();
            }
            if (this._initiatingServerFileSyncItemConflictCounter != null)
            {
                this._initiatingServerFileSyncItemConflictCounter.Dispose();
            }
            // Peer server related counters
            if (this._peerServerLocalFileSyncDetectingChangeCounter != null)
            {
                // The peer-server counters follow. Any counter added to the class needs its own
                // guarded Dispose here, or its instance is only released when it is collected.
                this._peerServerLocalFileSyncDetectingChangeCounter.Dispose();
            }
            if (this._peerServerLocalFileSyncDetectedChangeCounter != null)
            {
                this._peerServerLocalFileSyncDetectedChangeCounter.Dispose();
            }
            if (this._peerServerLocalFileSyncCopyingFileCounter != null)
            {
                this._peerServerLocalFileSyncCopyingFileCounter.Dispose();
            }
            if (this._peerServerLocalFileSyncApplyingChangeCounter != null)
            {
                this._peerServerLocalFileSyncApplyingChangeCounter.Dispose();
            }
            if (this._peerServerLocalFileSyncAppliedChangeCounter != null)
            {
                this._peerServerLocalFileSyncAppliedChangeCounter.Dispose();

            }

            if(this._peerServerFileSyncTotalFileDownloadRequests != null)
            {
                this._peerServerFileSyncTotalFileDownloadRequests.Dispose();
            }

            if(this._peerServerFileSyncTotalFileUploadRequests != null)
            {
                this._peerServerFileSyncTotalFileUploadRequests.Dispose();
            }

            if(this._peerServerLocalFileSyncSkippedFileDetectedCounter != null)
            {
                this._peerServerLocalFileSyncSkippedFileDetectedCounter.Dispose();
            }

            if(this._peerServerLocalFileSyncSkippedChangeCounter != null)
            {
                this._peerServerLocalFileSyncSkippedChangeCounter.Dispose();
            }

            if(this._peerServerFileSyncItemConflictCounter != null)
            {
                this._peerServerFileSyncItemConflictCounter.Dispose();
            }
            
            
            // The WCF, timers and threads counters are released last, which ends the level
            // tracking for timers and threads on this instance.
            if (this._remoteWCFCallsMadeCounter != null)
            {
                this._remoteWCFCallsMadeCounter.Dispose();
            }

            if (this._numberOfTimersCreatedCounter != null)
            {
                this._numberOfTimersCreatedCounter.Dispose();
            }

            if (this._numberOfThreadsCreatedCounter != null)
            {
                this._numberOfThreadsCreatedCounter.Dispose();
            }
        }

        #endregion
    }
}
