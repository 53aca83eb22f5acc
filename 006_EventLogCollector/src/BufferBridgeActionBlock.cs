/*
 * Builds TPL Dataflow pipelines that pass work items to asynchronous handlers with bounded
 * buffering and bounded parallelism. Each setup method pairs a BufferBlock with an ActionBlock and
 * links them with completion propagation. It stores both in public fields so callers can post
 * items and later complete the buffer to drain the action. The three pipelines carry TaskInfo to
 * CollectAuditingData.CollectQueryAsync, ProcessQueryInfo to ProcessEventLogQuery.CollEventsAsync,
 * and EventDetailInfo to EventsDataParallelism.DataParallelismEvents. Parallelism is twice
 * ParallelCount, which the constructors set to the processor count.
 */
using System;
using System.Diagnostics.Eventing.Reader;
using System.Security;
using System.Threading.Tasks.Dataflow;

namespace EventLogCollector
{
    public class BufferBridgeActionBlock
    {
        // to be declared by each component
        private int _parallelismNumber;     // MaxDegree of Parallism
        private IWriteLog _appLogs;

        /// <summary>
        /// ParallelCount is read only when blocks are built, so changing it afterwards does not
        /// affect pipelines that already exist.
        /// </summary>
        public int ParallelCount
        {
            get { return _parallelismNumber; }
            set { _parallelismNumber = value; }
        }

        /// <summary>
        /// These fields are assigned by GetBufferActionBridge and stay null until that method has
        /// run.
        /// </summary>
        public BufferBlock<TaskInfo> _bufferTask;
        public ActionBlock<TaskInfo> _actionTaskCollect;

        public BufferBlock<TaskInfo> _bufferData;
        public ActionBlock<TaskInfo> _actionDataCollect;

        public BufferBlock<EventDetailInfo> _bufferEvents;
        public ActionBlock<EventDetailInfo> _actionEventsCollect;

        public BufferBlock<ProcessQueryInfo> _bufferEventIds;
        public ActionBlock<ProcessQueryInfo> _actionEventIds;

        public string _moduleName = "EventLogCollector";
        public string _className = "BufferBridgeActionBlock";

        public BufferBridgeActionBlock()
        {
            this._appLogs = new WriteLog();
            // parallel setup for EVERY component
            ParallelCount = Environment.ProcessorCount;
        }

        public BufferBridgeActionBlock(int parellelCount)
        {
            this._appLogs = new WriteLog();
            // parallel setup for EVERY component
            ParallelCount = Environment.ProcessorCount;
        }

        public void GetBufferActionBridge(string sqlServerName, SQLServerAuthenticationModeEnum authenticationMode, string sqlUserName, string sqlPasswrd, string errorlogpath, string dbName)
        {
            try
            {
                // A single CollectAuditingData instance, built from the SQL connection settings,
                // is shared by every concurrent run of the action delegate.
                CollectAuditingData collectData = new CollectAuditingData(sqlServerName, authenticationMode, sqlUserName, sqlPasswrd, errorlogpath, dbName);
                // Once the buffer holds 120 items, SendAsync waits and Post is declined, which
                // throttles producers. The action block queues at most 30 items. On an 8-core
                // machine, MaxDegreeOfParallelism is 8 × 2 = 16 concurrent collections.
                _bufferTask = new BufferBlock<TaskInfo>(new DataflowBlockOptions { BoundedCapacity = 120 });
                _actionTaskCollect = new ActionBlock<TaskInfo>(async info =>
                {
                    await collectData.CollectQueryAsync(info);
                }, new ExecutionDataflowBlockOptions { BoundedCapacity = 30, MaxDegreeOfParallelism = ParallelCount * 2 });
                // Completing _bufferTask completes _actionTaskCollect after the buffered items
                // have been handed over, so awaiting the action's Completion waits for all work.
                // An exception thrown inside the delegate faults the ActionBlock instead of
                // reaching the catch below.
                _bufferTask.LinkTo(_actionTaskCollect, new DataflowLinkOptions { PropagateCompletion = true });
            }
            catch (Exception ex)
            {
                // Only failures while the blocks are being built are logged here, and the fields
                // may then be left null.
                _appLogs.WriteToLog(_moduleName, _className, ex.Message, 0,"");           
            }
        }


        /// <summary>
        /// This Function for Buffer Bridge 2
        /// </summary>
        public void GenerateEventLogQuery()
        {
            ProcessEventLogQuery processEvtQuery = new ProcessEventLogQuery();
            try
            {
                _bufferEventIds = new BufferBlock<ProcessQueryInfo>(new DataflowBlockOptions { BoundedCapacity = 120 });
                // One ProcessEventLogQuery instance serves all parallel invocations, and the
                // capacities match those of the task pipeline.
                _actionEventIds = new ActionBlock<ProcessQueryInfo>(async info =>
                {
                    await processEvtQuery.CollEventsAsync(info);
                }, new ExecutionDataflowBlockOptions { BoundedCapacity = 30, MaxDegreeOfParallelism = ParallelCount * 2 });
                _bufferEventIds.LinkTo(_actionEventIds, new DataflowLinkOptions { PropagateCompletion = true });

            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_moduleName, _className, ex.Message, 0,"");
            }
        }
        
        /// <summary>
        /// This Function for Buffer Bridge 3
        /// </summary>
        public void StoringEventLogsInDPm()
        {
            EventsDataParallelism eventsDPLM = new EventsDataParallelism();
            try
            {
                // Per-event items use larger bounds, 1000 buffered and 500 queued at the action,
                // so many small records can wait before producers are held back.
                _bufferEvents = new BufferBlock<EventDetailInfo>(new DataflowBlockOptions { BoundedCapacity = 1000 });
                _actionEventsCollect = new ActionBlock<EventDetailInfo>(async info =>
                {
                    await eventsDPLM.DataParallelismEvents(info);
                }, new ExecutionDataflowBlockOptions { BoundedCapacity = 500, MaxDegreeOfParallelism = ParallelCount * 2 });
                _bufferEvents.LinkTo(_actionEventsCollect, new DataflowLinkOptions { PropagateCompletion = true });
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_moduleName, _className, ex.Message, 0,"");
            }
        }
    }
}
