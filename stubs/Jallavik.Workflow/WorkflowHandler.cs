// Stand-in for Jallavik.Workflow.dll (the order workflow runtime); see the README's stand-ins.
using System;
using System.Diagnostics;

namespace Jallavik.Workflow.Runtime
{
    /// <summary>
    /// Raises an event on a running order workflow. No workflow engine runs here, so no workflow
    /// instance exists to receive the event: the call is written to the trace and ends.
    /// </summary>
    public static class WorkflowHandler
    {
        public static void RaiseEventOnWorkflow(Guid workflowId, string eventName, long orderId)
        {
            Trace.WriteLine(string.Format("No workflow runtime: event {0} for order {1} (workflow {2}) not raised.", eventName, orderId, workflowId));
        }
    }
}
