using System;
using System.Collections;

  /// <summary>
  /// Summary description for ScopedVariables.
  /// </summary>
  /// 
  public class ScopedVariables
  {
    private Hashtable refTable = new Hashtable();
    private Hashtable boolTable = new Hashtable();
    private Hashtable tableTable = new Hashtable();
    private ScopedVariables parent = null;

    public ScopedVariables(ScopedVariables parent)
    {
      this.parent = parent;
    }

    public bool GetBool(string id)
    {
      if (boolTable.ContainsKey(id))
      {
        return (bool) boolTable[id];
      }
      else if (parent != null)
      {
        return parent.GetBool(id);
      }
      else
      {
        throw new NullReferenceException("bool value for id " + id + " not found!");
      }
    }

    public string GetString(string id) 
    {
      if (refTable.ContainsKey(id))
      {
        return (string)refTable[id];
      }
      else if (parent != null)
      {
        return parent.GetString(id);
      }
      else
      {
        throw new NullReferenceException("Value for id " + id + " not found!");
      }
    }

    public bool HasString(string key)
    {
      if (refTable.ContainsKey(key))
      {
        return true;
      }
      else if (parent != null)
      {
        return parent.HasString(key); 
      }
      else
      {
        return false;
      }
    }


    public ReportValue GetField(string key)
    {
      if (tableTable.ContainsKey(key))
      {
        return (ReportValue) tableTable[key];
      }
      else if (parent != null)
      {
        return parent.GetField(key);
      }
      else
      {
        throw new NullReferenceException("Value for id " + key + " not found!");
      }
    }
    public bool HasField(string key)
    {
      if (tableTable.ContainsKey(key))
      {
        return true;
      }
      else if (parent != null)
      {
        return parent.HasField(key); 
      }
      else
      {
        return false;
      }
    }

    public void SetString(string id, string refValue)
    {
      if (refValue == null)
      {
        refTable.Remove(id);
      }
      else
      {
        refTable[id] = refValue;
      }
    }

    public void SetBool(string id, bool refValue)
    {
      boolTable[id] = refValue;
    }

    public void SetField(string id, ReportValue refValue)
    {
      tableTable[id] = refValue;
    }

    public ScopedVariables GetParent()
    {
      return parent;
    }

  }
