/*
 * Defines two block elements of a sequence diagram. TextBlock implements IBlockStart and
 * NamedBlock implements IBlockEnd, which are the roles SequenceBody's block searches match on, and
 * both expose their Source through BlockSource so that starts and ends can be paired. Each copies
 * its own state to and from an ElementMemento in Save and Restore after the base class has done
 * its part. Each also adds its text to a SearchContext when blocks are included in a search.
 * TextBlock's bar and expansion setters mark the element dirty only when the stored value actually
 * changes, and its default color lives in the element's appearance settings when one exists.
 */
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

public partial class TextBlock : EditorContext, IBlockStart, IBlockSourceElement
{
  /// <summary>
  /// Starts with an empty label, both bars shown, the default line color and the block expanded;
  /// defaultColor is not set here.
  /// </summary>
  public TextBlock()
  {
    this.label = string.Empty;
    this.hasTopBar = true;
    this.hasBottomBar = true;
    this.lineColor = DefaultLineColor;
    this.isExpanded = true;
  }

  /// <summary>
  /// Accepts only another TextBlock. For any other element it returns false without calling the
  /// base. Otherwise the base copies the shared state first, and then the flags, colors, Source and
  /// Text are taken over from the source block.
  /// </summary>
  public override bool InitializeFromCompatibleElement(SDElementBase Compatible)
  {
    if (Compatible is TextBlock)
    {
      base.InitializeFromCompatibleElement(Compatible);

      TextBlock SourceAsChild = (TextBlock)Compatible;
      this.SetIsExpanded(SourceAsChild.GetIsExpanded());
      this.SetHasBottomBar(SourceAsChild.GetHasBottomBar());
      this.SetDefaultColor(SourceAsChild.GetDefaultColor());
      this.SetHasTopBar(SourceAsChild.GetHasTopBar());

      Source = SourceAsChild.Source;
      Text = SourceAsChild.Text;
      this.SetLineColor(SourceAsChild.GetLineColor());

      return true;
    }
    return false;
  }

  /// <summary>
  /// Writes the block's values into the memento only when that memento is itself a TextBlock; the
  /// base class always saves first.
  /// </summary>
  public override void Save(ElementMemento node)
  {
      base.Save(node);
      TextBlock BlockNode = node as TextBlock;
      if(BlockNode != null) 
      {
        BlockNode.Text = Text;
        BlockNode.SetHasTopBar(this.GetHasTopBar());
        BlockNode.SetHasBottomBar(this.GetHasBottomBar());
        BlockNode.SetLineColor(this.GetLineColor());
        BlockNode.SetIsExpanded(this.GetIsExpanded());
        BlockNode.SetDefaultColor(this.GetDefaultColor());
      }
  }

  /// <summary>
  /// Reads the same six values back through the setters, so a flag that differs from the current
  /// one marks the element dirty.
  /// </summary>
  public override void Restore(ElementMemento node)
  {
      base.Restore(node);
      TextBlock BlockNode = node as TextBlock;
      if(BlockNode != null) 
      {
        Text = BlockNode.Text;
        this.SetHasTopBar(BlockNode.GetHasTopBar());
        this.SetHasBottomBar(BlockNode.GetHasBottomBar());
        this.SetLineColor(BlockNode.GetLineColor());
        this.SetIsExpanded(BlockNode.GetIsExpanded());
        this.SetDefaultColor(BlockNode.GetDefaultColor());
      }
  }

  public override string SerializationTypeString
  {
    get
    {
      return Resources.GetString("\t?+/?49?\u00186591\u001F6?7?4.");
    }
  }

  public object BlockSource 
  {
    get
    {
      return Source;
    }
  }


  /// <summary>
  /// Adds the label as block text only when the block is related to TouchedElements and the label
  /// isn't empty; in every other case the classifier is left untouched.
  /// </summary>
  public override void InitializeClassifier(IClassifierReference Classifier, Classifier2 TouchedElements)
  {
    if(IsRelated(TouchedElements))
    {
      if(!StringHelper.IsEmpty(label))
        Classifier.AddBlockText(label);
    }
  }

  /// <summary>
  /// When the search includes blocks, Text is offered as a match whose target is the member that
  /// MemberLookup finds on the runtime type under the same resource key. base.Search runs in every
  /// case, after this match.
  /// </summary>
  public override void Search(SearchContext FEM)
  {
    if (FEM.IncludeBlocks())
    {
      FEM.AddMatchForText(Text, ElementName, ElementTypeName, ResourceLookup.ComposeKey("", Resources.GetString("\u000E?\".")), Location, GetDiagram(), this, new SearchTarget(this, MemberLookup.Find(GetType(), Resources.GetString("\u000E?\"."))));
    }
    base.Search(FEM);
  }


  public bool GetHasTopBar()
  {
    return hasTopBar;
  }
  public void SetHasTopBar(bool v)
  {
    // Comparing first keeps repeated sets from raising a change. A top bar change is reported as
    // structural, while the bottom bar setter reports a content change.
    if(v != hasTopBar) 
    {
      hasTopBar = v;
      SetDirty(ModelUpdateEventType.StructuralChange);
    }
  }

  public bool GetHasBottomBar()
  {
    return hasBottomBar;
  }
  public void SetHasBottomBar(bool v)
  {
    if(v != hasBottomBar) 
    {
      hasBottomBar = v;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }

  public DefaultAppearance GetLineColor()
  {
    return lineColor;
  }
  public void SetLineColor(DefaultAppearance value)
  {
    // Assigns and marks dirty only when DefaultAppearance.Compare returns true for the new and
    // current value.
    if(DefaultAppearance.Compare(value, lineColor)) 
    {
      lineColor = value;	
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }

  public bool GetIsExpanded()
  {
    return isExpanded;
  }
  public void SetIsExpanded(bool v)
  {
    if(v != isExpanded) 
    {
      isExpanded = v;
      SetDirty(ModelUpdateEventType.StructuralChange);
    }
  }

  public DefaultAppearance GetDefaultColor()
  {
    // When an appearance exists the color comes from its settings, so the defaultColor field is
    // read only when HasAppearance is false.
    if(HasAppearance)
      return GetAppearance().GetSettings().GetColor();
    else
      return defaultColor;
  }
  public void SetDefaultColor(DefaultAppearance value)
  {
    // When Compare returns true, the value goes into the appearance settings rather than into
    // defaultColor, and no dirty mark is raised here. Otherwise an existing appearance has its
    // settings reset.
    if(DefaultAppearance.Compare(value, defaultColor)) 
    {
      GetAppearance().GetSettings().SetColor(value);
    } 
    else 
    {
      if(HasAppearance)
        GetAppearance().GetSettings().Reset();
    }
  }

  public override string Label
  {
    get
    {
      // The block's own label goes in front of whatever label the base class builds.
      return label + base.Label;
    }
  }

  #region Appearance stuff 
  public SDElement.ElementAppearance GetAppearance()
  {
    // Casts the base Appearance, so the stored appearance must be an SDElement.ElementAppearance.
    return (SDElement.ElementAppearance)Appearance;
  }
  public void SetAppearance(SDElement.ElementAppearance value)
  {
    Appearance = value;
  }

  public override string AppearanceKey
  {
    get
    {
      return Resources.GetString("\u00186591\u001B**?;(;49?");
    }
  }
  #endregion

  public override string ElementTypeName
  {
    get
    {
      return ResourceLookup.ComposeKey("SD", Resources.GetString("\u00186591"));
    }
  }

  public override string ElementName
  {
    get
    {
      return label;
    }
  }
}


public partial class NamedBlock : EditorContext, IBlockEnd, IBlockSourceElement
{
  /// <summary>
  /// Title and caption start empty; caption is what Label and ElementName show.
  /// </summary>
  public NamedBlock()
  {
    this.title = string.Empty;
    this.caption = string.Empty;
  }

  /// <summary>
  /// Only Name and Text go into a NamedBlock memento, after the base class has saved its part.
  /// </summary>
  public override void Save(ElementMemento node)
  {
      base.Save(node);
      NamedBlock BlockNode = node as NamedBlock;
      if(BlockNode != null) 
      {
        BlockNode.Name = Name;
        BlockNode.Text = Text;
      }
  }

  public override void Restore(ElementMemento node)
  {
      base.Restore(node);
      NamedBlock BlockNode = node as NamedBlock;
      if(BlockNode != null) 
      {
        Name = BlockNode.Name;
        Text = BlockNode.Text;
      }
  }

  public override string SerializationTypeString
  {
    get
    {
      return Resources.GetString("\t?+/?49?\u00186591\u001F4>");
    }
  }

  public object BlockSource 
  {
    get
    {
      return Source;
    }
  }

  /// <summary>
  /// Offers Name and Text as two separate matches, each with a target member looked up under its
  /// own key, before base.Search runs.
  /// </summary>
  public override void Search(SearchContext FEM)
  {
    if (FEM.IncludeBlocks())
    {
      FEM.AddMatchForText(Name, ElementName, ElementTypeName, ResourceLookup.ComposeKey("", Resources.GetString("\u0014;7?")), Location, GetDiagram(), this, new SearchTarget(this, MemberLookup.Find(GetType(), Resources.GetString("\u0014;7?"))));
      FEM.AddMatchForText(Text, ElementName, ElementTypeName, ResourceLookup.ComposeKey("", Resources.GetString("\u000E?\".")), Location, GetDiagram(), this, new SearchTarget(this, MemberLookup.Find(GetType(), Resources.GetString("\u000E?\"."))));
    }
    base.Search(FEM);
  }


  public override string Label
  {
    get
    {
      // The caption goes in front of the label the base class builds.
      return caption + base.Label;
    }
  }

  #region Appearance stuff 

  public override string AppearanceKey
  {
    get
    {
      return Resources.GetString("\u00186591\u001F4>\u001B**?;(;49?");
    }
  }
  #endregion

  public override string ElementTypeName
  {
    get
    {
      return ResourceLookup.ComposeKey("SD", Resources.GetString("\u00186591z\u001F4>"));
    }
  }

  public override string ElementName
  {
    get
    {
      return caption;
    }
  }
}
