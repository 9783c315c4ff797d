using System.Collections;
using Infragistics.Win;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class TreeRecordEditorTests
	{
		private class Node : DataRecord3.TreeRecord
		{
			private Hashtable values = new Hashtable();
			public string name;
			public int level;
			public bool children;
			public override object this[string key] { get { return values[key]; } set { values[key] = value; } }
			public override object this[int index] { get { return values[index]; } set { values[index] = value; } }
			public override string Name { get { return name; } set { name = value; } }
			public override int OutlineLevel { get { return level; } }
			public override bool HasChildren { get { return children; } }
		}

		private class Owner : EmbeddableEditorOwnerBase
		{
			public object Value;
			public override object GetValue(object ownerContext) { return Value; }
		}

		[Fact]
		public void TheEditorShowsAndRenamesItsRecordAndReadsItsTreeState()
		{
			Node node = new Node();
			node.name = "Task";
			node.level = 2;
			node.children = true;
			node.SetExpansionState(false);
			Owner owner = new Owner();
			owner.Value = node;
			TreeRecordEditor editor = new TreeRecordEditor(owner);
			EmbeddableUIElementBase element = new EmbeddableUIElementBase(null, owner, editor, null);

			Assert.Equal(2, editor.GetOutlineLevel(element));
			Assert.True(editor.HasChildRecords(element));
			Assert.False(editor.IsNodeExpanded(element));
			owner.Value = "text";
			Assert.Equal(0, editor.GetOutlineLevel(element));
			Assert.True(editor.IsNodeExpanded(element));

			editor.Value = node;
			Assert.Same(node, editor.Value);
			editor.Value = "Renamed";
			Assert.Equal("Renamed", node.Name);
			editor.Value = null;
			Assert.Null(editor.Value);
		}
	}
}
