/*
 * Holds the ordered element list of a sequence diagram body together with the body's color and
 * visibility settings. Block pairing is found by scanning elements forward or backward from a
 * block, counting nested starts and ends that share its BlockSource. Pasting builds an
 * ElementBuffer, optionally records a PasteCommandAction on the diagram, and then inserts the
 * buffer's elements one after another. Cut elements from this same diagram are first taken out of
 * their old places. Setters, Save and Restore keep the settings in step with an ElementMemento and
 * mark the body dirty on change.
 */
using System;
using System.Collections;
using System.Text;

using Dalriza.SDB;
using Dalriza.SDB.Sequence;

public partial class SequenceBody : SDElementBase
{
  public SequenceBody()
  {
    primaryColor = DefaultPrimaryColor;
    secondaryColor = DefaultSecondaryColor;
    tertiaryColor = DefaultTertiaryColor;
    showHeader = DefaultShowHeader;
    showFooter = DefaultShowFooter;
    showSeparators = DefaultShowSeparators;
    quaternaryColor = DefaultQuaternaryColor;

    // The element list is created with SDElement as its element type and room for 20 entries, and
    // SetStrict(true) is called before it becomes elements.
    Dalriza.StrictArrayList list = new Dalriza.StrictArrayList(typeof(SDElement), 20);
    list.SetStrict(true);
    elements = list;
  }

  public override void InitializeFromTemplate(SDElementBase templateChild, ElementCollection template)
  {
    base.InitializeFromTemplate(templateChild, template);
  }

  /// <summary>
  /// Copies all seven settings into the memento only when it is a SequenceBody; the base class
  /// always saves first.
  /// </summary>
  public override void Save(ElementMemento node)
  {
      base.Save(node);
      SequenceBody LinkNode = node as SequenceBody;
      if(LinkNode != null) 
      {
        LinkNode.SetSecondaryColor(this.GetSecondaryColor());
        LinkNode.SetTertiaryColor(this.GetTertiaryColor());
        LinkNode.SetQuaternaryColor(this.GetQuaternaryColor());
        LinkNode.SetShowSeparators(this.GetShowSeparators());
        LinkNode.SetPrimaryColor(this.GetPrimaryColor());
        LinkNode.SetShowHeader(this.GetShowHeader());
        LinkNode.SetShowFooter(this.GetShowFooter());
      }
  }

  public override void Restore(ElementMemento node)
  {
      base.Restore(node);
      SequenceBody LinkNode = node as SequenceBody;
      if(LinkNode != null) 
      {
        this.SetSecondaryColor(LinkNode.GetSecondaryColor());
        this.SetTertiaryColor(LinkNode.GetTertiaryColor());
        this.SetQuaternaryColor(LinkNode.GetQuaternaryColor());
        this.SetShowSeparators(LinkNode.GetShowSeparators());
        this.SetPrimaryColor(LinkNode.GetPrimaryColor());
        this.SetShowHeader(LinkNode.GetShowHeader());
        this.SetShowFooter(LinkNode.GetShowFooter());
        // Raised once after all setters have run, even when none of them changed a value.
        SetDirty(ModelUpdateEventType.ContentChange);
      }
  }

  public string IndexToText(int index)
  {
    return index.ToString();
  }

  public override string SerializationTypeString
  {
    get
    {
      return Resources.GetString("\t?+/?49?\u00185>#");
    }
  }


  /// <summary>
  /// Forwards to the diagram's classifier collection, so the body must belong to a diagram.
  /// </summary>
  public Classifier2 FindByName(string name)
  {
    return this.GetClassifierCollection().FindByName(name);
  }

  /// <summary>
  /// Finds the block end or divider that belongs to the given block. The first loop stops one past
  /// the block, or at Count when the block isn't in the list, which yields null. The second loop
  /// only considers elements with the same BlockSource: a start raises depth, and an end at depth 0
  /// is returned, otherwise it lowers depth. A divider is returned only at depth 0. For [block,
  /// start, end, divider], the inner start makes depth 1, its end drops depth back to 0, and the
  /// divider is returned.
  /// </summary>
  public SDElement FindElementAfterBlock(TextBlock block)
  {
    int index = 0;
    for (; index < elements.Count; index++)
    {
      if (elements[index] == block)
      {
        index++;
        break;
      }
    }
    if (index < elements.Count)
    {
      int depth = 0;
      for (; index < elements.Count; index++)
      {
        IBlockSourceElement candidate = elements[index] as IBlockSourceElement;
        if (candidate != null && candidate.BlockSource == block.BlockSource)
        {
          // The end test comes before the divider and start tests, so an element that implements
          // several of these interfaces is treated as an end.
          if (candidate is IBlockEnd)
          {
            if (depth == 0)
              return (SDElement)candidate;
            depth--;
          }
          else if (candidate is IBlockDivider)
          {
            if (depth == 0)
              return (SDElement)candidate;
          }
          else if (candidate is IBlockStart)
          {
            depth++;
          }
        }
      }
    }
    return null;
  }

  /// <summary>
  /// Walks backward to find the start that opens the given element's block. When the element is
  /// missing, index stays at Count. When the element is first in the list, index becomes -1. In
  /// both cases the range check returns null.
  /// </summary>
  public TextBlock FindBlockBefore(IBlockSourceElement block)
  {
    int index = 0;
    for (; index < elements.Count; index++)
    {
      if (elements[index] == block)
      {
        index--;
        break;
      }
    }
    if (index >= 0 && index < elements.Count)
    {
      int depth = 0;
      for (; index >= 0; index--)
      {
        IBlockSourceElement candidate = elements[index] as IBlockSourceElement;
        if (candidate != null && block.BlockSource == candidate.BlockSource)
        {
          // Ends met on the way back raise depth, so a nested start and end pair cancels out.
          // Dividers are skipped entirely, and the first start met at depth 0 is returned, cast to
          // TextBlock.
          if (candidate is IBlockEnd)
          {
            depth++;
          }
          else if (!(candidate is IBlockDivider) && candidate is IBlockStart)
          {
            if (depth == 0)
              return (TextBlock)candidate;
            depth--;
          }
        }
      }
    }
    return null;
  }

  /// <summary>
  /// The copy flag decides whether the buffer is marked as a copy, which InsertBuffer uses to
  /// choose between inserting duplicates and moving cut elements.
  /// </summary>
  public void PasteElements(int location, ElementMemento state, ArrayList copiedElements, bool copy, bool recordAction)
  {
    ElementBuffer SES = null;
    if(!copy)
    {
      SES = CreateBuffer(copiedElements);
    }
    else
    {
      SES = this.CreateFlaggedBuffer(copiedElements);
    }

    if(copy)
    {
      ElementCollection Collection = new ElementCollection(true);
      SES.CopyElements(Collection);
    }

    // The undo action is registered with the diagram before the elements are inserted, and it
    // carries the same buffer and a body insertion position at location.
    if(recordAction)
    {
      PasteCommandAction Action = new PasteCommandAction(SES.GetSourceDiagram(), GetDiagram(), SES, new InsertionPosition(location, InsertionPositionArea.Body), 10, Resources.GetString("\u001E(5*"));
      GetDiagram().AddCommandAction(Action, true);
    }

    InsertBuffer(location, SES);
    SetDirty(ModelUpdateEventType.StructuralChange);
  }

  /// <summary>
  /// Collects every element related to Lang first, and deletes only afterwards, so that no deletion
  /// happens while elements is being enumerated.
  /// </summary>
  public void RemoveRelatedElements(Classifier2 Lang, ArrayList Bang)
  {
    ArrayList related = new Dalriza.StrictArrayList(typeof(SDElement));

    foreach(SDElement SE in elements)
    {
      SE.GetRelatedElements(Lang, related);
      if(SE.IsRelated(Lang))
      {
        related.Add(SE);
      }
    }

    int loc;

    foreach (SDElement SE in related)
    {
      loc = 0;
      // The location is read before deletion, while the element is still in the list. It is needed
      // only when delete actions are being collected into Bang.
      if (Bang != null)
      {
        loc = GetElementLocation(SE);
      }
      bool didDel = false;

      object Bug = DeleteElement(SE, ref didDel, true);

      // Actions are added only for elements that DeleteElement reports as actually deleted.
      if ((didDel) && (Bang != null))
      {
        DeleteCommandAction Action = new DeleteCommandAction(GetDiagram(), SE, loc, Bug, 10, null);
        Bang.Add(Action);
      }
    }
  }

  public void InitializeClassifiers(IClassifierReference Classifier, Classifier2 TouchedElements)
  {
    foreach (SDElement sde in SubElements)
    {
      sde.InitializeClassifier(Classifier, TouchedElements);
    }
  }

  /// <summary>
  /// Builds a buffer for the body area with the copy flag cleared and fills it from copiedElements;
  /// CreateFlaggedBuffer differs only in setting that flag.
  /// </summary>
  protected ElementBuffer CreateBuffer(ArrayList copiedElements)
  {
    ElementBuffer RetVal = new ElementBuffer(GetDiagram());

    RetVal.SetElementType(SequenceDiagramElementType.Body);
    RetVal.SetIsCopy(false);

    FillBuffer(copiedElements, RetVal);

    return RetVal;
  }

  protected ElementBuffer CreateFlaggedBuffer(ArrayList copiedElements)
  {
    ElementBuffer RetVal = new ElementBuffer(GetDiagram());

    RetVal.SetElementType(SequenceDiagramElementType.Body);
    RetVal.SetIsCopy(true);

    FillBuffer(copiedElements, RetVal);

    return RetVal;
  }

  /// <summary>
  /// Each inserted element pushes location forward by its TotalInsertionPositions, so the elements
  /// keep their order. For example, location 3 and a first element taking 2 positions put the next
  /// element at 5. Incomplete elements are handed back to the buffer instead of being inserted.
  /// </summary>
  protected void InsertBuffer(int location, ElementBuffer buffer)
  {
    bool DoingLocal = (buffer.GetSourceDiagram() == GetDiagram());
    if(DoingLocal) 
    {
      if(buffer.GetIsCopy())
      {
        foreach(SDElement SE in buffer.GetElements())
        {
          if(SE.IsComplete)
          {
            InsertElementAtLocation(location,SE);
            location = location + SE.TotalInsertionPositions;
          }
          else 
          {
            buffer.IncompleteElement(SE);
          }
        }
      }
      else
      { 
        // The location is adjusted before the cut elements are removed, because removing them
        // shifts the positions that follow.
        location = AdjustPasteLocation(buffer.GetElements(), location);
        foreach(SDElement SE in buffer.GetElements()) 
        {
          RemoveElement(SE);
        }
        foreach(SDElement SE in buffer.GetElements())
        {
          InsertElementAtLocation(location,SE);
          location = location + SE.TotalInsertionPositions;
        }
      }
    } 
    else 
    {
      foreach(SDElement SE in buffer.GetElements())
      {
        // Elements from another diagram are given this body as owner before insertion.
        SE.SetOwner(this);
        if(SE.IsComplete)
        {
          InsertElementAtLocation(location,SE);
          location = location + SE.TotalInsertionPositions;
        }
        else 
        {
          buffer.IncompleteElement(SE);
        }
      }
    }
  }

  /// <summary>
  /// Passes 0 as PasteLocation and the requested location as RootLocation. The override then
  /// subtracts one, so AdjustPasteLocation(list, 7) calls the base with -1 and 7.
  /// </summary>
  protected int AdjustPasteLocation(ArrayList ArrayList1, int PasteLocation) 
  {
    return this.AdjustPasteLocationForCutElements(ArrayList1, 0, PasteLocation);
  }

  public override int AdjustPasteLocationForCutElements(ArrayList CopiedElements, int PasteLocation, int RootLocation)
  {
    return base.AdjustPasteLocationForCutElements(CopiedElements, PasteLocation - 1, RootLocation);
  }

  #region PrimaryColor
  public DefaultAppearance GetPrimaryColor() 
  {
    return primaryColor;
  }

  public void SetPrimaryColor(DefaultAppearance value)
  {
    // Assigns and marks dirty only when DefaultAppearance.Compare returns true; the tertiary and
    // quaternary setters pass the arguments in the opposite order.
    if(DefaultAppearance.Compare(primaryColor, value)) 
    {
      primaryColor = value;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion PrimaryColor

  #region SecondaryColor
  public DefaultAppearance GetSecondaryColor() 
  {
    return secondaryColor;
  }

  public void SetSecondaryColor(DefaultAppearance value)
  {
    if(DefaultAppearance.Compare(secondaryColor, value)) 
    {
      secondaryColor = value;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion SecondaryColor

  #region TertiaryColor
  public DefaultAppearance GetTertiaryColor()
  {
    return tertiaryColor;
  }

  public void SetTertiaryColor(DefaultAppearance value)
  {
    if(DefaultAppearance.Compare(value, tertiaryColor))
    {
      tertiaryColor = value;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion TertiaryColor

  #region HeaderDisplay
  public bool GetShowHeader()
  {
    return showHeader;
  }

  public void SetShowHeader(bool val)
  {
    // Boolean settings are compared first, so setting the same value raises no content change.
    if(showHeader != val) 
    {
      showHeader = val;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion HeaderDisplay

  #region FooterDisplay
  public bool GetShowFooter()
  {
    return showFooter;
  }

  public void SetShowFooter(bool val)
  {
    if(showFooter != val) 
    {
      showFooter = val;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion FooterDisplay

  #region QuaternaryColor
  public DefaultAppearance GetQuaternaryColor()
  {
    return quaternaryColor;
  }

  public void SetQuaternaryColor(DefaultAppearance value)
  {
    if(DefaultAppearance.Compare(value, quaternaryColor))
    {
      quaternaryColor = value;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion QuaternaryColor

  #region SeparatorDisplay
  public bool GetShowSeparators()
  {
    return showSeparators;
  }

  public void SetShowSeparators(bool val)
  {
    if(showSeparators != val) 
    {
      showSeparators = val;
      SetDirty(ModelUpdateEventType.ContentChange);
    }
  }
  #endregion SeparatorDisplay

  public ClassifierCollection GetClassifierCollection()
  {
    // Without a diagram there is no classifier collection, and null is returned.
    if (GetDiagram() != null)
    {
      return GetDiagram().GetClassifierCollection();
    }
    return null;
  }

  public override string ElementTypeName
  {
    get
    {
      return ResourceLookup.ComposeKey(Resources.GetString(""), Resources.GetString("\u00185>#"));
    }
  }
}
