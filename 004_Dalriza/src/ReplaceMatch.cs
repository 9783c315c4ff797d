using System;
using System.Text.RegularExpressions;

/// <summary>
/// ReplaceMatch represents one match of a given expression. It allows
/// the creation of the replacement text and the undoing of the replacement.
/// </summary>
public class ReplaceMatch {
    private ReplaceTracker manager; // reference to manager
    
    // objects used for replacement
    private Regex regex;  // regex for search
    private Match match; // regex matched by search
    
    private string beforeText;
    private string group;
    private string elementName;
    private string source;
    private string text; // text containing the match
    private string undoText; // text restored on undo
    private int startIndex; // index within text
    private int length; // replacement length
    
    private ModelNode matchObject; // object in which match was found
    private object matchUserData;
    private IReplaceable provider; // reference to provider which created this object

    private bool replaced = false;

    /// =======================================================================
    /// ReplaceMatch ctor
    /// =======================================================================
    public ReplaceMatch(Regex regex, Match match) {
        this.regex = regex;
        this.match = match;
        // save indexes
        startIndex = match.Index;
        length = match.Length;
    }
  
    /// =======================================================================
    /// Replace the matched text with the replacement (which may name the
    /// groups of the match, e.g. $1) in the object the match was found in,
    /// and have the manager adjust the other matches of the set.
    /// =======================================================================
    public virtual void Replace(string replacement) {
        if (Replaced || !CanReplace) {
            return;
        }
        string replacementText = Regex.Replace(Match.Value, replacement);
        string replacedText = Text.Substring(0, StartIndex) + replacementText + Text.Substring(StartIndex + Length);
        Provider.Replace(replacedText);
        undoText = Text;
        Replaced = true;
        int len = replacedText.Length - Text.Length;
        Length = replacementText.Length;
        Text = replacedText;
        if (Manager != null) {
            Manager.ReplacePerformed(this, Text, len);
        }
    }

    /// =======================================================================
    /// Undo a replace.  This method restores the original text and has the
    /// manager notify the other matches of the set so that their offsets
    /// are adjusted.
    /// </summary>
    /// =======================================================================
    public virtual void UndoReplace() {

        // if this object supports undo
        if (Replaced && MatchObject != null && Provider != null && Provider.CanUndo()) {
            // have the object perform the undo
            Provider.Undo();
            // mark this match as not replaced
            Replaced = false;
            // determine the change in length
            int len = undoText.Length - Text.Length;
            // adjust its own length
            Length = Length + len;
            // restore the original text
            Text = undoText;
            // have the manager adjust the other matches
            if (Manager != null) {
                Manager.ReplacePerformed(this, Text, len);
            }
        }
    }
  
    /// =======================================================================
    /// The manager object must maintain track of all the matches within
    /// a set.  When a text replacement is done within an object within
    /// the set, all the other instances of the word must be adjusted
    /// so that they will be replaced proper.
    /// </summary>
    /// =======================================================================
    public virtual void AdjustOffset(int ajust) {
        StartIndex = StartIndex + ajust;
    }
  
    /// =======================================================================
    /// create the replacement value for the matched text
    /// </summary>
    /// =======================================================================
    protected virtual string GenerateReplacementText(string replacement) {
        // replacement string can contain special values, e.g.
        // $1 to indicate contents of first set of parenthesis
        // so we let the regexp object do the replacment
        string replacementText = Regex.Replace(Match.Value, replacement);
        if (replacementText == null) {
            replacementText = String.Empty;
        }
    
        // construct the replaced text        
        int endIndex = StartIndex + Length;
        string replacedText = string.Format("{0}<@R:{1:d}@>{2}<@R@>{3}", Text.Substring(0, StartIndex), Length, replacementText, Text.Substring(endIndex));
    
        return replacedText;
    }
  
    /// <summary>
    /// Gets or sets the manager.
    /// </summary>
    /// <value>The manager.</value>
    public ReplaceTracker Manager {
        get { 
            return manager;
        }
        set { 
            manager = value;
        }    
    }
  
    /// <summary>
    /// Gets or sets the regex.
    /// </summary>
    /// <value>The regex.</value>
    public Regex Regex {
        get { 
            return regex;
        }
        set { 
            regex = value;
        }    
    }
  
    /// <summary>
    /// Gets or sets the match.
    /// </summary>
    /// <value>The match.</value>
    public Match Match {
        get { 
            return match;
        }
        set { 
            match = value;
        }    
    }
  
    /// <summary>
    /// Gets the matched text.
    /// </summary>
    /// <value>The matched text.</value>
    public string MatchedText {
        get { 
            return match.Value;
        }    
    }
    
    /// <summary>
    /// Gets or sets the before text.
    /// </summary>
    /// <value>The before text.</value>
    public string BeforeText {
        get {
            return beforeText;
        }
        set {
            beforeText = value;
        }
    }
  
    /// <summary>
    /// Gets or sets the group.
    /// </summary>
    /// <value>The group.</value>
    public string Group {
        get {
            return group;
        }
        set {
            group = value;
        }
    }

    /// <summary>
    /// Gets or sets the element name.
    /// </summary>
    /// <value>The element name.</value>
    public string ElementName {
        get {
            return elementName;
        }
        set {
            elementName = value;
        }
    }
  
    /// <summary>
    /// Gets or sets the source.
    /// </summary>
    /// <value>The source.</value>
    public string Source {
        get {
            return source;
        }
        set {
            source = value;
        }
    }
  
    /// <summary>
    /// Gets or sets the text containing the match.
    /// </summary>
    /// <value>The text.</value>
    public string Text {
        get {
            return text;
        }
        set {
            text = value;
        }
    }

    /// <summary>
    /// Gets or sets the start index.
    /// </summary>
    /// <value>The start index.</value>
    public int StartIndex {
        get {
            return startIndex;
        }
        set {
            startIndex = value;
        }
    }
  
    /// <summary>
    /// Gets or sets the length.
    /// </summary>
    /// <value>The length.</value>
    public int Length {
        get {
            return length;
        }
        set {
            length = value;
        }
    }
  
    /// <summary>
    /// Gets or sets the match object.
    /// </summary>
    /// <value>The match object.</value>
    public ModelNode MatchObject {
        get {
            return matchObject;
        }
        set {
            matchObject = value;
        }
    }

    /// <summary>
    /// Gets or sets the match user data.
    /// </summary>
    /// <value>The match user data.</value>
    public object MatchUserData {
        get {
            return matchUserData;
        }
        set {
            matchUserData = value;
        }
    }

    /// <summary>
    /// Gets or sets the provider.
    /// </summary>
    /// <value>The provider.</value>
    public IReplaceable Provider {
        get {
            return provider;
        }
        set {
            provider = value;
        }
    }

    /// <summary>
    /// Gets or sets a value indicating whether this <see cref="ReplaceMatch"/> is replaced.
    /// </summary>
    /// <value><c>true</c> if replaced; otherwise, <c>false</c>.</value>
    public bool Replaced {
        get {
            return replaced;
        }
        set {
            replaced = value;
        }
    }

    /// <summary>
    /// test to determine if one can replace.  this is used internally,
    /// against the provider's CanReplace.
    /// </summary>
    /// <value><c>true</c> if this instance can replace; otherwise, <c>false</c>.</value>
    public bool CanReplace {
        get {
            return Provider != null && Provider.CanReplace;
        }
    }
}
