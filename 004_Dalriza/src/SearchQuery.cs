using System;
using System.Collections;
using System.Windows.Forms;
using System.Text.RegularExpressions;

using Dalriza.Common;
using Dalriza.InfragisticsActipro;

/// <summary>
/// Search settings and the matches they produced.
/// </summary>
public class SearchQuery
{
	private System.Text.RegularExpressions.Regex m_regex;
	private System.Collections.ArrayList m_results = new Dalriza.StrictArrayList(typeof(ReplaceMatch));

	public SearchQuery(System.Text.RegularExpressions.Regex r)
	{
		m_regex = r;
	}


	public void AddMatches(String pText, String pDiagram, String pElement, String pType, String pAttribute, ModelNode pParentModel, Object pOwner, IReplaceable p)
	{
		if (pText == null)
			return;

		// do our regex
		if(m_regex != null)
		{
			System.Text.RegularExpressions.MatchCollection mc = m_regex.Matches(pText);
			ReplaceTracker results = null;
			if(mc.Count > 1)
			{
				results = new ReplaceTracker();
			}
			foreach(System.Text.RegularExpressions.Match m in mc)
			{
				ReplaceMatch o = new ReplaceMatch(m_regex,m);
				if(results != null)
				{
					results.AddMatch(o);
				}
				o.Text = pText;
				o.BeforeText = pDiagram;
				o.Group = pElement;
				o.ElementName = pType;
				o.Source = pAttribute;
				o.MatchObject = pParentModel;
				o.MatchUserData = pOwner;
				o.Provider = p;
				m_results.Add(o);
			}
		}
	}

	/// <summary>
	/// Whether a node of the model is searched, by the kind of element the search is for.
	/// </summary>
	public bool IsInScope(ModelNode node)
	{
		if (m_fAllDiagrams)
			return node is ModelElement && !(node is Classifier);
		if (m_fSequenceDiagrams)
			return node is ActionItem;
		if (m_fClassifiers)
			return node is Classifier;
		return true;
	}

	/// <summary>
	/// Adds the matches in a node of the model: its name and description, and the elements of
	/// its diagram (names, stereotypes, documentation, the text of notes).
	/// </summary>
	public void SearchNode(ModelNode node)
	{
		if (m_fSearchDiagramNames)
			AddPropertyMatches(node, "Name", node, node.ObjectType, node, node);
		if (m_fSearchDescriptions)
			AddPropertyMatches(node, "Description", node, node.ObjectType, node, node);

		EditContext diagram = node.Content;
		if (diagram != null)
		{
			if (m_fSearchDescriptions)
			{
				AddPropertyMatches(diagram, "Title", node, node.ObjectType, node, diagram);
				AddPropertyMatches(diagram, "Description", node, node.ObjectType, node, diagram);
			}
			SearchElement(diagram.Header, node);
			SearchElement(diagram.Body, node);
		}
	}

	private void SearchElement(Element2 element, ModelNode node)
	{
		DiagramElement diagramElement = element as DiagramElement;
		string type = (diagramElement != null) ? diagramElement.ElementTypeName : element.GetType().Name;
		bool named = FindStringProperty(element, "Name") != null;

		if (m_fSearchNames)
			AddPropertyMatches(element, "Name", node, type, node, element);
		if (m_fSearchComments && !named)
			AddPropertyMatches(element, "Text", node, type, node, element);
		if (m_fSearchStereotypes)
			AddPropertyMatches(element, "Stereotype", node, type, node, element);
		if (m_fSearchDescriptions)
			AddPropertyMatches(element, "Documentation", node, type, node, element);

		foreach (Element2 child in element.SubElements)
			SearchElement(child, node);
	}

	/// <summary>
	/// Adds the matches in a text property of an object; a match replaces through the property.
	/// </summary>
	private void AddPropertyMatches(object owner, string property, ModelNode node, string type, ModelNode parentModel, object element)
	{
		System.Reflection.PropertyInfo pi = FindStringProperty(owner, property);
		if (pi == null)
			return;
		string elementName = (owner is Element2) ? ((Element2)owner).GetElementName() : node.Name;
		AddMatches((string)pi.GetValue(owner, null), node.Name, elementName, type, property, parentModel, element, new PropertyReplaceItem(owner, pi));
	}

	private static System.Reflection.PropertyInfo FindStringProperty(object owner, string property)
	{
		foreach (System.Reflection.PropertyInfo pi in owner.GetType().GetProperties())
		{
			if (pi.Name == property && pi.PropertyType == typeof(string) && pi.CanRead && pi.CanWrite && pi.GetIndexParameters().Length == 0)
				return pi;
		}
		return null;
	}

	#region Properties
	/// <summary>
	/// Gets or sets the regex.
	/// </summary>
	public System.Text.RegularExpressions.Regex Pattern
	{
		get { return this.m_regex; }
		set { this.m_regex = value; }
	}

	/// <summary>
	/// Gets or sets the results.
	/// </summary>
	public System.Collections.ArrayList Matches
	{
		get { return this.m_results; }
		set { this.m_results = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether only the active element is searched.
	/// </summary>
	public bool ActiveElementOnly
	{
		get { return this.m_fActiveElementOnly; }
		set { this.m_fActiveElementOnly = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether all elements are searched.
	/// </summary>
	public bool AllElements
	{
		get { return this.m_fAllElements; }
		set { this.m_fAllElements = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether all diagrams are searched.
	/// </summary>
	public bool AllDiagrams
	{
		get { return this.m_fAllDiagrams; }
		set { this.m_fAllDiagrams = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether sequence diagrams are searched.
	/// </summary>
	public bool SequenceDiagrams
	{
		get { return this.m_fSequenceDiagrams; }
		set { this.m_fSequenceDiagrams = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether classifiers are searched.
	/// </summary>
	public bool Classifiers
	{
		get { return this.m_fClassifiers; }
		set { this.m_fClassifiers = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether names are searched.
	/// </summary>
	public bool SearchNames
	{
		get { return this.m_fSearchNames; }
		set { this.m_fSearchNames = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether comments are searched.
	/// </summary>
	public bool SearchComments
	{
		get { return this.m_fSearchComments; }
		set { this.m_fSearchComments = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether stereotypes are searched.
	/// </summary>
	public bool SearchStereotypes
	{
		get { return this.m_fSearchStereotypes; }
		set { this.m_fSearchStereotypes = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether diagram names are searched.
	/// </summary>
	public bool SearchDiagramNames
	{
		get { return this.m_fSearchDiagramNames; }
		set { this.m_fSearchDiagramNames = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether tagged values are searched.
	/// </summary>
	public bool SearchTaggedValues
	{
		get { return this.m_fSearchTaggedValues; }
		set { this.m_fSearchTaggedValues = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether keywords are searched.
	/// </summary>
	public bool SearchKeywords
	{
		get { return this.m_fSearchKeywords; }
		set { this.m_fSearchKeywords = value; }
	}

	/// <summary>
	/// Gets or sets a value indicating whether descriptions are searched.
	/// </summary>
	public bool SearchDescriptions
	{
		get { return this.m_fSearchDescriptions; }
		set { this.m_fSearchDescriptions = value; }
	}

	private bool m_fActiveElementOnly;
	private bool m_fAllElements;
	private bool m_fAllDiagrams;
	private bool m_fSequenceDiagrams;
	private bool m_fClassifiers;
	private bool m_fSearchNames;
	private bool m_fSearchComments;
	private bool m_fSearchStereotypes;
	private bool m_fSearchDiagramNames;
	private bool m_fSearchTaggedValues;
	private bool m_fSearchKeywords;
	private bool m_fSearchDescriptions;

	#endregion
}
