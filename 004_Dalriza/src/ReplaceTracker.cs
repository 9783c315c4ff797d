using System.Collections;

/// <summary>
/// ReplaceTracker manages a set of ReplaceMatch
/// objects which are all derived from the same regular expression
/// and set of replacement values.
/// </summary>
public class ReplaceTracker {
    private ArrayList matched = new ArrayList();
  
    /// <summary>
    /// Add adds a match to the set
    /// </summary>
    public virtual void AddMatch(ReplaceMatch replaceMatch) {
        matched.Add(replaceMatch);
        replaceMatch.Manager = this;
    }
  
    /// <summary>
    ///  ReplacePerformed is called when a replaced operation is done.
    /// This allows the object set to notify all objects not replaced
    /// of the new offsets.
    ///
    /// We also adjust the matched text so that an undo can be done.
    /// </summary>
    public virtual void ReplacePerformed(ReplaceMatch replaceMatch, string text, int len) {
    		
        foreach (ReplaceMatch other in matched) {
            
            // skip the object which was replaced
            if (other != replaceMatch) {
            
                // if we are to the left of this object, we adjust 'this' replacment
                // index to reflect the text change.  We do not need to adjust
                // ourselves.
                if (other.StartIndex > replaceMatch.StartIndex) {
                    other.AdjustOffset(len);
                }
			
                // set the matched text so we can undo
                other.Text = text;
            }
        }
    }
}
