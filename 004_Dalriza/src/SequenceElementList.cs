using System;
using System.Collections;

using Dalriza;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using Dalriza.SDB.Structure;
using Dalriza.SDB.Use;
using Dalriza.SDB.Task;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Widgets;
using Dalriza.Tracing;
using Dalriza.SMF;

		/// <summary>
		/// Holds the elements taking part in a copy/paste operation.
		/// </summary>
		public class SequenceElementList
		{
			private ArrayList m_elements;
			private ArrayList m_elementsBeforePaste;
			private bool m_bSelectInBucket;
			private SequenceDiagramElementType m_currentScope;
			private int m_numIncompletes;

			public SequenceElementList(EditContext parent)
			{
				m_elements = new StrictArrayList(typeof(Element2));
				m_elementsBeforePaste = null;
				m_bSelectInBucket = false;
				m_currentScope = SequenceDiagramElementType.Body;	// Only used for ESD's
				m_numIncompletes = 0;
				m_parent = parent;
			}

			// Creates a copy holding the same elements and settings, but not the
			// count of incomplete elements.
			public SequenceElementList CreateCopy()
			{
				SequenceElementList cpy = new SequenceElementList(m_parent);
				cpy.ReplaceElements(m_elements);
				cpy.m_bSelectInBucket = m_bSelectInBucket;
				cpy.m_currentScope = m_currentScope;
				return cpy;
			}

			public void ReplaceElements(ArrayList list)
			{
				m_elements.Clear();
				foreach ( Element2 element in list )
				{
					m_elements.Add(element);
				}
			}

			public void AddElement(Element2 uiele)
			{
				m_elements.Add(uiele);
			}

			public bool ContainsElement(Element2 uiele)
			{
				return m_elements.Contains(uiele);
			}

			public virtual void CopyElements(ElementMapper dictionary)
			{
				m_elementsBeforePaste = m_elements;
				ArrayList newElements = new ArrayList(m_elements.Count);
				foreach(DiagramElement element in m_elements)
				{
					DiagramElement newUIElement = element.Copy(dictionary);
					dictionary.Associate(element, newUIElement);
					newElements.Add(newUIElement);
				}
				m_elements = newElements;
			}

			/// <summary>
			/// This method provides the placeholder for anything that must be done when
			/// an element in the list is determined to be an incomplete one.
			/// </summary>
			/// <param name="uiele"></param>
			public virtual void IncompleteElement(Element2 uiele)
			{
				m_numIncompletes++;
			}

			public virtual void PasteCompleted(bool succeeded)
			{
				if (succeeded && m_elementsBeforePaste != null)
				{
					m_elements = m_elementsBeforePaste;
					m_elementsBeforePaste = null;
				}
			}

			private EditContext m_parent;

			// Gets the parent
			public EditContext Parent { get { return m_parent; } }

			// Gets the elements
			public ArrayList Elements { get { return m_elements; } }

			/// <summary>
			/// If the paste is done at the top-level, then paste contents into the
			/// palette.
			/// </summary>
			public bool SelectInBucket { get { return m_bSelectInBucket; } }

			public void SetExpanded(bool value) { m_bSelectInBucket = value; }

			/// <summary>
			/// Specifies the valid scope, that is entire body, or a selected box.
			/// </summary>
			public SequenceDiagramElementType RequiredSDET { get { return m_currentScope; } }

			public void SetElementType(SequenceDiagramElementType value) { m_currentScope = value; }

			/// <summary>
			/// Gets the number of incomplete elements we dealt with along the way.
			/// </summary>
			public int NumIncompletes { get { return m_numIncompletes; } }

			public void SetIncompleteCount(int value) { m_numIncompletes = value; }
		}
