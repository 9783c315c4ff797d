using System;
using System.Collections;
using System.Text;
using Dalriza.Record;

public class RecordPriorityManager : IRecordPriorityManager
{
    #region Constructor
	/// <summary>
	/// Initializes a new instance of <see cref="RecordPriorityManager"/>.
	/// </summary>
	public RecordPriorityManager()
	{
	}
    #endregion Constructor

    /// <summary>
    /// Determines whether the specified source is related to the target.
    /// </summary>
    /// <param name="source">The source.</param>
    /// <param name="target">The target.</param>
    /// <returns>
    /// 	<c>true</c> if the specified source is related; otherwise, <c>false</c>.
    /// </returns>
    public virtual bool AreRelated(DataRecord3 source, DataRecord3 target)
    {
        // A null exclusion list is passed, so every related record found is checked.
        ArrayList relations = GetRelatedRecords(source, null);
        foreach (DataRecord3 relation in relations)
        {
            if (relation.RecordId.Equals(target.RecordId))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Determines whether the specified task is a prioritized ranking task.
    /// </summary>
    /// <param name="task">the specified task</param>
    /// <returns>
    /// 	<c>true</c> if the specified task is prioritized ranking; otherwise, <c>false</c>.
    /// </returns>
    public virtual bool IsRankPrioritized(DataRecord3 task)
    {
        // A completed task is never rank prioritized, whatever its priority value.
        if (IsCompleted(task))
            return false;

        int priority = GetPriority(task);
        if (DataRecord3.IsUnranked(priority))
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Gets the related records.
    /// </summary>
    /// <param name="fromTask">the task whose related records are searched.</param>
    /// <param name="records">records to leave out, may be null.</param>
    /// <returns>array list of the related records</returns>
    public virtual ArrayList GetRelatedRecords(DataRecord3 fromTask, ArrayList records)
    {
        IDataTable table = fromTask.DatabaseTable;
        if (table == null)
        {
            return new ArrayList();
        }

        RecordSelectCriteria criteria = GetRelatedRecordCriteria(fromTask);
        // Requires a task in a table; with the default criteria of null, what is selected depends
        // on the table's SelectBase.
        DataRecord3[] relatedTasks = table.SelectBase(criteria);

        ArrayList related = new ArrayList(relatedTasks.Length);

        bool sourceRanked = IsRankPrioritized(fromTask);
        bool sourceCompleted = IsCompleted(fromTask);
        PriorityRange sourceRange = DataRecord3.GetPriorityRange(GetPriority(fromTask));

        foreach (DataRecord3 relatedTask in relatedTasks)
        {
            // Related means matching the source in priority range, completed state and ranked
            // state.
            if (sourceRange == DataRecord3.GetPriorityRange(GetPriority(relatedTask)) && IsCompleted(relatedTask) == sourceCompleted && IsRankPrioritized(relatedTask) == sourceRanked)
            {
                bool include = true;

                if (records != null)
                {
                    foreach (DataRecord3 visitedTask in records)
                    {
                        if (visitedTask.RecordId.Equals(relatedTask.RecordId))
                        {
                            include = false;
                            break;
                        }
                    }
                }

                // The source task itself is always left out, even when it is not in the exclusion
                // list.
                if (relatedTask.EqualId(fromTask))
                {
                    include = false;
                }

                if (include)
                    related.Add(relatedTask);
            }
        }
        return related;
    }

    /// <summary>
    /// Determines whether two tasks have the same ranked priority.
    /// </summary>
    /// <param name="a">A.</param>
    /// <param name="b">The b.</param>
    /// <returns></returns>
    public virtual bool EqualRankedPriority(DataRecord3 a, DataRecord3 b)
    {
        // make sure these are ranked priorities
        if (false == IsRankPrioritized(a))
            return false;
        if (false == IsRankPrioritized(b))
            return false;

        int p1 = GetPriority(a);
        int p2 = GetPriority(b);
        return p1 == p2;
    }

    /// <summary>
    /// Shifts the priority of the specified task down the queue one step.
    /// </summary>
    /// <param name="task">the task to shift</param>
    /// <param name="limitTask">the task under which the destination task should never be shifted</param>
    /// <param name="limitRange">the maximum priority or ordinal value to shift to</param>
    /// <param name="execute">flag indicating to execute or not</param>
    /// <returns>the action object</returns>
    public virtual DataChangeSet ShiftPriorityDown(DataRecord3 task, DataRecord3 limitTask, int limitRange, bool execute)
    {
        // evaluate the relationship to the parent task
        if (IsRankPrioritized(task))
        {
            int priority = GetPriority(task);
            bool shift = true;
            if (limitTask != null)
            {
                int parentPriority = GetPriority(limitTask);
                // A ranked task does not shift when it is in a different range from the limit
                // task, ranks above it (lower number), or is already past limitRange.
                if ((DataRecord3.GetPriorityRange(priority) != DataRecord3.GetPriorityRange(parentPriority)) || (priority < parentPriority) || (priority > limitRange))
                {
                    shift = false;
                }
            }
            if (shift)
            {
                // Moving down one step means priority plus 1; SetPriority also sets the ordinal to
                // 0.
                return SetPriority(task, priority + 1, execute);
            }
        }
        else
        {
            int priority = GetPriority(task);
            int ordinal = task.GetOrdinal();
            bool shift = true;
            if (limitTask != null)
            {
                int parentOrdinal = limitTask.GetOrdinal();
                int parentPriority = GetPriority(limitTask);

                // An unranked task shifts its ordinal only when it has the limit task's exact
                // priority and does not come before it.
                if ((priority != parentPriority) || ordinal < parentOrdinal)
                {
                    shift = false;
                }
            }
            if (shift)
            {
                return SetOrdinal(task, ordinal + 1, execute);
            }
        }
        return null;
    }

    /// <summary>
    /// Shifts the ordinal of the specified task down the queue one step.
    /// </summary>
    /// <param name="task">The specified task.</param>
    /// <param name="data">The data.</param>
    /// <param name="execute">if set to <c>true</c> [execute].</param>
    /// <returns>the action object</returns>
    public virtual DataChangeSet ShiftOrdinalDown(DataRecord3 task, DataRecord3 data, bool execute)
    {
        int priority = GetPriority(task);
        int ordinal = task.GetOrdinal();
        bool shift = true;

        if (data != null)
        {
            int parentPriority = GetPriority(data);
            int parentOrdinal = data.GetOrdinal();

            if ((priority != parentPriority) || ordinal < parentOrdinal)
            {
                shift = false;
            }
        }

        if (shift)
        {
            return SetOrdinal(task, ordinal + 1, execute);
        }
        return null;
    }

    /// <summary>
    /// Gets the priority of the specified task.
    /// </summary>
    /// <param name="task">the specified task.</param>
    /// <returns>the priority</returns>
    public virtual int GetPriority(DataRecord3 task)
    {
        return task.GetPriority();
    }

    /// <summary>
    /// Gets the ordinal of the specified task.
    /// </summary>
    /// <param name="task">the specified task.</param>
    /// <returns>the ordinal</returns>
    public virtual int GetOrdinal(DataRecord3 task)
    {
        return task.GetOrdinal();
    }

    /// <summary>
    /// Cache of ordinal indexes by record id, filled on first request and never cleared, so later
    /// ordinal changes are not reflected.
    /// </summary>
    private Hashtable indexedTasks;

    /// <summary>
    /// Gets the ordinal index of the specified task.
    /// </summary>
    /// <param name="task">the specified task.</param>
    /// <returns>the ordinal index</returns>
    public virtual int GetOrdinalIndex(DataRecord3 task)
    {
        int index = 0;

        if (indexedTasks != null)
        {
            if (indexedTasks.ContainsKey(task.RecordId))
            {
                index = (int)indexedTasks[task.RecordId];
            }
            else
            {
                index = task.GetOrdinalIndex();

                indexedTasks[task.RecordId] = index;
            }
        }
        else
        {
            indexedTasks = new Hashtable();

            index = task.GetOrdinalIndex();

            indexedTasks[task.RecordId] = index;
        }

        return index;
    }

    /// <summary>
    /// Sets the priority.
    /// </summary>
    /// <param name="task">the task.</param>
    /// <param name="value">the value.</param>
    /// <param name="execute">flag indicating to execute or not.</param>
    /// <returns>the action object</returns>
    public DataChangeSet SetPriority(DataRecord3 task, int value, bool execute)
    {
        return SetPriority(task, value, 0, execute);
    }

    /// <summary>
    /// Sets the priority.
    /// </summary>
    /// <param name="task">the task.</param>
    /// <param name="value">the value.</param>
    /// <param name="ordinalValue">the ordinal value.</param>
    /// <param name="execute">flag indicating to execute or not.</param>
    /// <returns>the action object</returns>
    public virtual DataChangeSet SetPriority(DataRecord3 task, int value, int ordinalValue, bool execute)
    {
        // Both changes are always requested; with execute false, null is returned.
        DataChangeSet priorityAction = task.SetPriority(value, execute);
        DataChangeSet ordinalAction = task.SetOrdinal(ordinalValue, execute);
        if (execute)
        {
            // Priority and ordinal changes are grouped into one composite action so they are
            // handled as a single action.
            CompositeAction action = new CompositeAction(StringTable.GetString("\t?.z\n(35(3.#"));
            action.AddAction(priorityAction);
            action.AddAction(ordinalAction);
            return action;
        }
        else
        {
            return null;
        }
    }

    /// <summary>
    /// Sets the ordinal.
    /// </summary>
    /// <param name="task">the task.</param>
    /// <param name="value">the value.</param>
    /// <param name="execute">flag indicating whether or not to execute.</param>
    /// <returns>the action object</returns>
    public virtual DataChangeSet SetOrdinal(DataRecord3 task, int value, bool execute)
    {
        return task.SetOrdinal(value, execute);
    }

    /// <summary>
    /// Determines whether the specified task is completed.
    /// </summary>
    /// <param name="task">the task.</param>
    /// <returns>
    /// 	<c>true</c> if the specified task is completed; otherwise, <c>false</c>.
    /// </returns>
    public virtual bool IsCompleted(DataRecord3 task)
    {
        return task.GetPriorityCompleted();
    }

    /// <summary>
    /// Gets the related record criteria.
    /// </summary>
    /// <param name="task">the current task.</param>
    /// <returns>the criteria</returns>
    protected virtual RecordSelectCriteria GetRelatedRecordCriteria(DataRecord3 task)
    {
        // Default criteria is null; subclasses override this to select related records.
        return null;
    }
}
