using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.Synchronization.Data;
using Jallavik.Cms;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework
{
  public class ESyncDataTransformStrategyHandler
  {
    private static List<ESyncDataTransformStrategy> _strategyList = new List<ESyncDataTransformStrategy>();

    internal static List<ESyncDataTransformStrategy> StrategyList
    {
      get
      {
        // Lazy load: an empty list is treated as not loaded, so when the configuration yields no
        // strategies, loading is tried again on every access. A load failure is logged and the
        // previous list is returned.
        if (_strategyList == null || _strategyList.Count == 0)
        {
          try
          {
            // dynamically load and create the eSync strategies defined in the eSync configuration file.
            _strategyList = ObjectFactory.GetStrategyList<ESyncDataTransformStrategy>("ESyncDataTransform");
          }
          catch(Exception ex)
          {
            ConsoleWriter.WriteLine(ex);
          }
        }

        return _strategyList;
      }
    }

    /// <summary>
    /// Adds to the same list StrategyList returns; once it is not empty, configured strategies are
    /// no longer loaded.
    /// </summary>
    public static void AddStrategyForUnitTest(ESyncDataTransformStrategy strategy)
    {
      _strategyList.Add(strategy);
    }

    /// <summary>
    /// Entry point for the rows-selected event. Returns without any work when there are no
    /// strategies, when the sync profile cannot be reached, or when every table is empty.
    /// Exceptions are logged and not rethrown, so a failing transform does not stop the sync.
    /// </summary>
    public static void OnAfterDataRowSelected(DbChangesSelectedEventArgs eventArgs, DBSyncProcessor processor)
    {
      try
      {
        if (StrategyList == null || StrategyList.Count == 0 || processor == null || 
            processor.LocalDatabaseInstance == null || 
            processor.LocalDatabaseInstance.SyncRequest == null || 
            processor.LocalDatabaseInstance.SyncRequest.SyncProfile == null)
        {
          // no strategies to invoke, nothing to do here.
          return;
        }

        bool rowsToTransform = false;
        if (eventArgs != null && eventArgs.Context != null && eventArgs.Context.DataSet != null && 
            eventArgs.Context.DataSet.Tables != null && eventArgs.Context.DataSet.Tables.Count > 0)
        {
          // iterate through the tables
          for (int tableIndex = 0; tableIndex < eventArgs.Context.DataSet.Tables.Count; tableIndex++)
          {
            if (eventArgs.Context.DataSet.Tables[tableIndex].Rows.Count > 0)
            {
              // There is at least one row to transform.
              rowsToTransform = true;
              break;
            }
          }
        }
        else
        {
          //nothing to do, dataset is empty.
          return;
        }

        // if there are no rows to transform, something is wrong. However, executing in this state will not result in harmful effect.  However, doing so is a waste of time, so we take that into account by short circuiting the method.
        if (rowsToTransform == false)
        {
          return;
        }

        // perform the logic in a separate method to allow for unit testing methods.
        ExecuteDataTransformStrategies(eventArgs.Context.DataSet, processor);

      }
      catch (Exception ex)
      {
        ConsoleWriter.WriteLine(ex);
      }
    }

    /// <summary>
    /// Invokes all configured data transformation strategies against the given dataset.
    /// This method is meant to be for unit testing purposes only.
    /// </summary>
    /// <param name="processor">The dbsync processor to supply sync context data to the strategy, as needed.</param>
    public static void TestExecuteDataTransformStrategies(DataSet syncDataSet, DBSyncProcessor processor)
    {
      ExecuteDataTransformStrategies(syncDataSet, processor);
    }

    /// <summary>
    /// Invokes all configured data transformation strategies against the given dataset.
    /// </summary>
    /// <param name="processor">The dbsync processor to supply sync context data to the strategy, as needed.</param>
    private static void ExecuteDataTransformStrategies(DataSet syncDataSet, DBSyncProcessor processor)
    {
      if(syncDataSet == null || processor == null)
      {
        // we cannot continue without an input data set, and a processor is needed to provide context, so just return.
        return;
      }

      // create the data transformation context which is passed to all data transforms to help the strategies determine how to properly perform the transformation.
      SyncDataTransformContext context = CreateDataTransformContext(syncDataSet, processor);

      // create a look-up of all the dbsync tables and a duplicate disconnected (disassociated from the sql db connection to allow updates and adds) that strategies may use to update table data
      Dictionary<DataTable, DataTable> disconnectedTableLookUp = CreateDisconnectedTableLookUp(syncDataSet);

      int combinedRowsModified = 0;

      foreach (ESyncDataTransformStrategy strategy in StrategyList)
      {
        SyncStatusInfoList.SaveSyncInformation(processor.LocalDatabaseInstance.SyncRequest.SyncProfile, SyncStatusCode.StrategyProcessingStarted, 
          processor.LocalDatabaseInstance.SyncRequest.SyncProfile.RequestState.StatusInfo, StatusType.Information, 
          string.Format("Strategy '{0}' Execution Started.", strategy.GetType().FullName), "");

        // A failing strategy is recorded as an error, and the loop goes on with the next strategy;
        // rows it already wrote back to the source tables stay changed.
        try
        {
          // let each data transformation strategy try and make modifications to all tables to be transformed.
          for(int tableIndex = 0; tableIndex < syncDataSet.Tables.Count; tableIndex++)
          {
            DataTable tableToTransform = syncDataSet.Tables[tableIndex];
            DebugWriter.WriteLine("strategies", string.Format("There are {0} rows in table '{1}' for strategy '{2}' to transform", tableToTransform.Rows.Count, tableToTransform.TableName, strategy.GetType().FullName), 1);

            if (tableToTransform.Rows.Count > 0)
            {
              int rowsModified = RaiseDataRowEvents(tableToTransform, strategy, context, disconnectedTableLookUp, tableIndex);
              combinedRowsModified += rowsModified;
              DebugWriter.WriteLine("strategies", string.Format("Strategy '{0}' modified {1} rows.", strategy.GetType().FullName, rowsModified), 1);
            }
          }
        }
        catch (Exception ex)
        {
          HandleStrategyExecutionError(syncDataSet, processor, strategy, ex);
        }

        SyncStatusInfoList.SaveSyncInformation(processor.LocalDatabaseInstance.SyncRequest.SyncProfile, SyncStatusCode.StrategyProcessingCompleted,
          processor.LocalDatabaseInstance.SyncRequest.SyncProfile.RequestState.StatusInfo, StatusType.Information,
          string.Format("Strategy '{0}' Execution Completed.", strategy.GetType().FullName), "");
      }

      // The total counts each strategy's changes separately, so a row changed by two strategies
      // counts twice.
      DebugWriter.WriteLine("strategies", string.Format("{0} Strategy(s) modified {1} total row(s).", StrategyList.Count, combinedRowsModified), 1);

      SyncStatusInfoList.SaveSyncInformation(processor.LocalDatabaseInstance.SyncRequest.SyncProfile, SyncStatusCode.ProcessingDatabaseChanges,
        processor.LocalDatabaseInstance.SyncRequest.SyncProfile.RequestState.StatusInfo, StatusType.Information,
        string.Format("{0} Strategy(s) modified {1} total row(s).", StrategyList.Count, combinedRowsModified), "");
    }

    private static void HandleStrategyExecutionError(DataSet syncDataSet, DBSyncProcessor processor, ESyncDataTransformStrategy strategy, Exception ex)
    {
      SyncStatusInfoList.SaveSyncInformation(processor.LocalDatabaseInstance.SyncRequest.SyncProfile, SyncStatusCode.StrategyProcessingError,
        processor.LocalDatabaseInstance.SyncRequest.SyncProfile.RequestState.StatusInfo, StatusType.Error,
        string.Format("Error '{0}' executing strategy '{1}' locally.", ex.Message, strategy.GetType().FullName), "");

      ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error"), 
        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName), 1);
      ConsoleWriter.WriteLine(ex);
    }

    /// <summary>
    /// Creates a mapping between the DBSync Exitng DataTable and a disassociated (from the SQL connection) DataTable.
    /// </summary>
    private static Dictionary<DataTable, DataTable> CreateDisconnectedTableLookUp(DataSet syncDataSet)
    {
      // Keyed by the DataTable instance, so two tables with the same name in the data set still
      // get their own copies.
      Dictionary<DataTable, DataTable> disconnectedTableLookUp = new Dictionary<DataTable, DataTable>();

      for (int tableIndex = 0; tableIndex < syncDataSet.Tables.Count; tableIndex++)
      {
        DataTable existingTable = syncDataSet.Tables[tableIndex];
        // Has only column names and types, without constraints or keys, so a strategy can add and
        // edit rows freely.
        DataTable disconnectedTable = new DataTable();

        PopulateColumns(existingTable, disconnectedTable);

        disconnectedTableLookUp.Add(existingTable, disconnectedTable);
      }

      return disconnectedTableLookUp;
    }

    /// <summary>
    /// Creates the context that is passed the strategies to help them determine the transformation insttructions.
    /// </summary>
    private static SyncDataTransformContext CreateDataTransformContext(DataSet syncDataSet, DBSyncProcessor processor)
    {
      SyncDataTransformContext context = new SyncDataTransformContext();
      context.Profile = processor.LocalDatabaseInstance.SyncRequest.SyncProfile.ToSyncProfileInstance();

      // assume we are dealing only with database changes
      context.Profile.DatabaseSyncConfig.SyncDatabase = true;
      context.TotalDataTables = syncDataSet.Tables.Count;

      for (int tableIndex = 0; tableIndex < syncDataSet.Tables.Count; tableIndex++)
      {
        context.TableRowCounts.Add(new SyncedTableRowCount
        {
          TableName = syncDataSet.Tables[tableIndex].TableName,
          TotalRows = syncDataSet.Tables[tableIndex].Rows.Count
        });
      }

      return context;
    }

    /// <summary>
    /// Runs one strategy over every row of one table, each row on a disconnected copy, and returns
    /// how many source rows were changed. Exceptions from the strategy propagate to the caller
    /// after cleanup.
    /// </summary>
    private static int RaiseDataRowEvents(DataTable existing, ESyncDataTransformStrategy strategy, SyncDataTransformContext context, Dictionary<DataTable, DataTable> disconnectedTableLookUp, int tableIndex)
    {
      int rowsModified = 0;

      // this disconnected table is NOT associated with a DB connection and can be updated by a strategy. This table will be populated with the stategy's modifications.
      DataTable disconnected = disconnectedTableLookUp[existing];

      try
      {
        // clear the table.
        disconnected.Rows.Clear();
        disconnected.AcceptChanges();

        // reset the context for the next table to raise row events for.
        context.RowContext.Reset();

        // build the collection of columns as defined by the data set. We will assume that this is the same as the actual data contained in the underlying table, but there are cases where that may not hold true, to watch out for.
        DataColumnCollection columns = disconnected.Columns;

        context.RowContext.TotalRows = existing.Rows.Count;
        context.RowContext.TableName = existing.TableName;
        context.RowContext.TableIndex = tableIndex;

        for (int rowIndex = 0; rowIndex < existing.Rows.Count; rowIndex++)
        {
          DataRow existingRow = existing.Rows[rowIndex];

          // Reading a field of a Deleted row throws, so these rows are never passed to a strategy
          // and never counted.
          if (existingRow.RowState == DataRowState.Deleted)
          {
            DebugWriter.WriteLine(WriterCategories.Join("dbsync", "warning"),
              "Skipping strategy event raise for deleted row, as data cannot be read off of such rows.", 1);

            continue;
          }

          // reset the row context to the same state it was in at the beginning.
          context.RowContext.ResetRow();

          // set the current row context properties
          context.RowContext.RowIndex = rowIndex + 1;
          context.RowContext.ActualRowState = existingRow.RowState;

          // add a new row to be modified by the strategy.
          DataRow disconnectedRow = disconnected.NewRow();

          // add the copy to the disconnected table.
          disconnected.Rows.Add(disconnectedRow);

          // copy data from the existing row to the new row.
          SetDataRowValues(columns, existingRow, disconnectedRow, false);

          // force accept changes so that the row state is Unchanged before the strategy runs.
          disconnectedRow.AcceptChanges();

          // raise the event and allow all valid strategies to process the data.
          strategy.OnAfterDataRowSelected(disconnectedRow, context);

          if (HasAnyValueChanged(columns, existingRow, disconnectedRow))
          {
            // the values of the disconnected row were changed by a data strategy validate and perform the necessary actions to account for this.

            if (IsSupportedRowState(existingRow.RowState))
            {
              // These row states ARE supported for data transformation. Record this transformation for logging purposes.

              rowsModified++;
              DebugWriter.WriteLine("dbsync", string.Format("The Strategy '{0}' modified the row.", strategy.GetType().FullName), 1);
              DebugWriter.WriteLine("dbsync", string.Format("Original Row (eSync): {0}", StateExtractor.GetPropertyValues(existingRow, WriterMask.Default)), 3);
              DebugWriter.WriteLine("dbsync", string.Format("Modified Row (Strategy '{0}'): {1}", strategy.GetType().FullName, StateExtractor.GetPropertyValues(disconnectedRow, WriterMask.Default)), 3);

              // Copy the modified values back to the existing row, keeping its row state, so the table can be updated through the DB connection.

              SetDataRowValues(columns, disconnectedRow, existingRow, true);
            }
            else
            {
              DebugWriter.WriteLine(WriterCategories.Join("dbsync", "warning"),
                "The original row could not be modified because it does not have a row state supporting modification.", 1);
            }
          }

          // delete this row to prevent discrepency. It was an added row.s
          disconnectedRow.Delete();

          // applies remaining pending changes in the temporary table that is not tied to a db connection in a no action sense. It's just here for cleanup.
          disconnected.AcceptChanges();
        }
        
        return rowsModified;
      }
      finally
      {
        // cleanup
        disconnected.Rows.Clear();
        disconnected.AcceptChanges();
      }
    }

    private static bool HasAnyValueChanged(DataColumnCollection columns, DataRow existingRow, DataRow disconnectedRow)
    {
      bool hasValueChanged = false;

      // Every column is checked even after a difference is found; the result is the same, only the
      // work differs.
      for (int cIndex = 0; cIndex < columns.Count; cIndex++)
      {
        // object.Equals treats two DBNull.Value as equal, so a null column that stays null is not
        // seen as a change.
        if(!object.Equals(disconnectedRow[columns[cIndex].ColumnName], existingRow[columns[cIndex].ColumnName]))
        {
          hasValueChanged = true;
        }
      }

      return hasValueChanged;
    }

    private static bool IsSupportedRowState(DataRowState state)
    {
      return state == DataRowState.Modified || state == DataRowState.Added;
    }

    private static void SetDataRowValues(DataColumnCollection columns, DataRow from, DataRow to, bool retainOriginalRowState)
    {
      DataRowState originalRowState = DataRowState.Unchanged;

      if(retainOriginalRowState)
      {
        // The target's state must be read before the column assignments below, because assigning
        // values to an Unchanged row turns it into Modified.
        originalRowState = to.RowState;
      }

      // we should not assume that the columns that exist in the target provider exist in the source provider and vice versa.
      // we don't need to worry this in local transforms...since the provider is the same.
      for (int cIndex = 0; cIndex < columns.Count; cIndex++)
      {
        // Values cannot be read from a Deleted row, so the copy is skipped and the target keeps
        // its values.
        if (from.RowState != DataRowState.Deleted)
        {
          to[columns[cIndex].ColumnName] = from[columns[cIndex].ColumnName];
        }
      }

      if(retainOriginalRowState)
      {
        switch(originalRowState)
        {
          // An Unchanged target keeps whatever state the assignments left, which is Modified if
          // any value was written.
          case DataRowState.Unchanged:
            break;
          case DataRowState.Added:
            // AcceptChanges commits the copied values as the row's original version, and SetAdded
            // restores the Added state, so the row is still inserted rather than dropped or
            // treated as unchanged.
            to.AcceptChanges();
            to.SetAdded();
            break;
          case DataRowState.Modified:
            // AcceptChanges followed by SetModified makes the copied values the original version
            // while keeping the row marked Modified, so it is still sent as an update.
            to.AcceptChanges();
            to.SetModified();
            break;
        }
      }
    }

    /// <summary>
    /// Copies only the name and data type of each column, in order.
    /// </summary>
    private static void PopulateColumns(DataTable existing, DataTable newTable)
    {
      newTable.TableName = existing.TableName;
      for (int columnIndex = 0; columnIndex < existing.Columns.Count; columnIndex++)
      {
        newTable.Columns.Add(existing.Columns[columnIndex].ColumnName, existing.Columns[columnIndex].DataType);
      }
    }
  }
}
