/*
 * Builds readable text describing a conflict, prefixed by a method name, with the destination
 * change's fields followed by the source change's fields. There are two overloads: one for classic
 * conflict args and one for the Extended (hash-mode) args, and both produce the same layout.
 */
using Microsoft.Synchronization;
using System.Text;

namespace Jallavik.FileSync.Framework
{
    internal static class ItemChangeFormatter
    {
        /// <summary>
        /// Output shape: "Name&gt;DestinationChange:" on the first line, then the destination
        /// fields, then "SourceChange:", then the source fields. The eight fields appear in the
        /// same order in both blocks.
        /// </summary>
        internal static string ClassicFormat(string methodName, ItemConflictingEventArgs args)
        {
            StringBuilder msg = new StringBuilder();
            
            // Line breaks are written as literal "\r\n", so the text is the same on every
            // platform.
            msg.AppendFormat("{0}>DestinationChange:\r\n", methodName);
            msg.AppendFormat("ChangeKind={0}, ChangeVersion={1}, CreationVersion={2}, IsMergeTombstone={3}, ItemId={4}, MergeTombstoneWinnerId={5}, ReplicaId={6}, WorkEstimate={7}\r\n", args.DestinationChange.ChangeKind, args.DestinationChange.ChangeVersion, args.DestinationChange.CreationVersion, args.DestinationChange.IsMergeTombstone, args.DestinationChange.ItemId, args.DestinationChange.MergeTombstoneWinnerId, args.DestinationChange.ReplicaId, args.DestinationChange.WorkEstimate);
            msg.Append("SourceChange:\r\n");
            // The source line has no trailing line break, so a caller that adds text directly
            // after it continues on the same line.
            msg.AppendFormat("ChangeKind={0}, ChangeVersion={1}, CreationVersion={2}, IsMergeTombstone={3}, ItemId={4}, MergeTombstoneWinnerId={5}, ReplicaId={6}, WorkEstimate={7}", args.SourceChange.ChangeKind, args.SourceChange.ChangeVersion, args.SourceChange.CreationVersion, args.SourceChange.IsMergeTombstone, args.SourceChange.ItemId, args.SourceChange.MergeTombstoneWinnerId, args.SourceChange.ReplicaId, args.SourceChange.WorkEstimate);

            return msg.ToString();
        }

        /// <summary>
        /// Uses the Extended namespace's conflict args but writes text with the same shape and
        /// field order as ClassicFormat, so the output of both sync modes reads alike.
        /// </summary>
        internal static string HashModeFormat(string methodName, Microsoft.Synchronization.Extended.ItemConflictingEventArgs args)
        {
            StringBuilder msg = new StringBuilder();

            msg.AppendFormat("{0}>DestinationChange:\r\n", methodName);
            msg.AppendFormat("ChangeKind={0}, ChangeVersion={1}, CreationVersion={2}, IsMergeTombstone={3}, ItemId={4}, MergeTombstoneWinnerId={5}, ReplicaId={6}, WorkEstimate={7}\r\n", args.DestinationChange.ChangeKind, args.DestinationChange.ChangeVersion, args.DestinationChange.CreationVersion, args.DestinationChange.IsMergeTombstone, args.DestinationChange.ItemId, args.DestinationChange.MergeTombstoneWinnerId, args.DestinationChange.ReplicaId, args.DestinationChange.WorkEstimate);
            msg.Append("SourceChange:\r\n");
            // As in ClassicFormat, the last line has no trailing line break.
            msg.AppendFormat("ChangeKind={0}, ChangeVersion={1}, CreationVersion={2}, IsMergeTombstone={3}, ItemId={4}, MergeTombstoneWinnerId={5}, ReplicaId={6}, WorkEstimate={7}", args.SourceChange.ChangeKind, args.SourceChange.ChangeVersion, args.SourceChange.CreationVersion, args.SourceChange.IsMergeTombstone, args.SourceChange.ItemId, args.SourceChange.MergeTombstoneWinnerId, args.SourceChange.ReplicaId, args.SourceChange.WorkEstimate);

            return msg.ToString();
        }
    }
}
