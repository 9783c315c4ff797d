/// <summary>
/// Orders records for sorting using three keys from the priority manager, each compared in
/// ascending order: priority, then ordinal, then ordinal index. A later key is used only when all
/// earlier keys tie.
/// </summary>
public class RecordComparer : System.Collections.IComparer
{
    //FIELDS
    private IRecordPriorityManager priorityManager;

    //CONSTRUCTORS
    public RecordComparer(IRecordPriorityManager collection) { this.priorityManager = collection; }

    //METHODS
    //--Comparison function.  Determines relative sort order for two items
    public int Compare(object x, object y)
    {
        // An argument of any other type throws InvalidCastException here.
        DataRecord3 recordX = (DataRecord3)x;
        DataRecord3 recordY = (DataRecord3)y;

       int xPriority = this.priorityManager.GetPriority(recordX);
       int yPriority = this.priorityManager.GetPriority(recordY);
       if (xPriority == yPriority)
       {
           int xOrdinal = this.priorityManager.GetOrdinal(recordX);
           int yOrdinal = this.priorityManager.GetOrdinal(recordY);
           if (xOrdinal == yOrdinal)
           {
               int xIndex = this.priorityManager.GetOrdinalIndex(recordX);
               int yIndex = this.priorityManager.GetOrdinalIndex(recordY);

               // Example: priorities 1 and 1, ordinals 2 and 2, and indexes 0 and 3 give a
               // negative result, so x sorts first.
               return xIndex.CompareTo(yIndex);
           }
           else { return xOrdinal.CompareTo(yOrdinal); }
       }
       else { return xPriority.CompareTo(yPriority); }
    }
}
