using System;
using System.Collections;
using System.Runtime.Serialization;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	#region MdiTabsBaseCollection

	/// <summary>
	/// An ordered list of <see cref="MdiTab"/> objects. Adding or removing a tab does not change the
	/// tab's owner: the manager sets that itself.
	/// </summary>
	[Serializable]
	public abstract class MdiTabsBaseCollection : ICollection, ISerializable
	{
		private ArrayList list = new ArrayList();

		[field: NonSerialized]
		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		protected MdiTabsBaseCollection()
		{
		}

		// Each tab is written under its own name: an array read back during deserialization may not be filled yet.
		protected MdiTabsBaseCollection( SerializationInfo info, StreamingContext context )
		{
			int count = info.GetInt32( "Count" );
			for ( int i = 0; i < count; i++ )
				this.list.Add( info.GetValue( "Item" + i, typeof( MdiTab ) ) );
		}

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "Count", this.list.Count );
			for ( int i = 0; i < this.list.Count; i++ )
				info.AddValue( "Item" + i, this.list[i] );
		}

		public MdiTab this[ int index ]
		{
			get { return (MdiTab)this.list[ index ]; }
		}

		public int Count { get { return this.list.Count; } }

		public bool Contains( MdiTab tab )
		{
			return this.list.Contains( tab );
		}

		public int IndexOf( MdiTab tab )
		{
			return this.list.IndexOf( tab );
		}

		internal void Add( MdiTab tab )
		{
			this.Insert( this.list.Count, tab );
		}

		internal void Insert( int index, MdiTab tab )
		{
			this.list.Insert( Math.Max( 0, Math.Min( index, this.list.Count ) ), tab );
			this.NotifyChanged();
		}

		internal void Remove( MdiTab tab )
		{
			int index = this.list.IndexOf( tab );
			if ( index >= 0 )
				this.RemoveAt( index );
		}

		internal void RemoveAt( int index )
		{
			this.list.RemoveAt( index );
			this.NotifyChanged();
		}

		internal void Clear()
		{
			this.list.Clear();
			this.NotifyChanged();
		}

		/// <summary>Moves a tab of this collection to another position.</summary>
		internal void Reposition( MdiTab tab, int newIndex )
		{
			int index = this.list.IndexOf( tab );
			if ( index < 0 )
				return;

			this.list.RemoveAt( index );
			this.list.Insert( Math.Max( 0, Math.Min( newIndex, this.list.Count ) ), tab );
			this.NotifyChanged();
		}

		private void NotifyChanged()
		{
			if ( null != this.SubObjectPropChanged )
				this.SubObjectPropChanged( new PropChangeInfo( this, TabbedMdiPropertyIds.Tabs, null ) );
		}

		public IEnumerator GetEnumerator()
		{
			// A copy, so that a loop may move the tabs it visits.
			return ( (ArrayList)this.list.Clone() ).GetEnumerator();
		}

		void ICollection.CopyTo( Array array, int index ) { this.list.CopyTo( array, index ); }
		bool ICollection.IsSynchronized { get { return false; } }
		object ICollection.SyncRoot { get { return this.list; } }
	}

	#endregion // MdiTabsBaseCollection

	#region MdiTabsCollection

	/// <summary>The tabs of a tab group, in the order they show.</summary>
	[Serializable]
	public class MdiTabsCollection : MdiTabsBaseCollection
	{
		public MdiTabsCollection()
		{
		}

		protected MdiTabsCollection( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
		}
	}

	#endregion // MdiTabsCollection

	#region HiddenMdiTabsCollection

	/// <summary>The tabs of MDI children that are not shown.</summary>
	[Serializable]
	public class HiddenMdiTabsCollection : MdiTabsBaseCollection
	{
		public HiddenMdiTabsCollection()
		{
		}

		protected HiddenMdiTabsCollection( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
		}
	}

	#endregion // HiddenMdiTabsCollection

	#region MdiTabGroupsCollection

	/// <summary>
	/// An ordered list of <see cref="MdiTabGroup"/> objects: the top groups of a manager, the child groups of a
	/// group, or a list made up for a calculation. Adding or removing a group does not change its parent.
	/// </summary>
	[Serializable]
	public class MdiTabGroupsCollection : ICollection, ISerializable
	{
		private ArrayList list = new ArrayList();

		[field: NonSerialized]
		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		public MdiTabGroupsCollection()
		{
		}

		public MdiTabGroupsCollection( MdiTabGroup[] tabGroups )
		{
			this.list.AddRange( tabGroups );
		}

		protected MdiTabGroupsCollection( SerializationInfo info, StreamingContext context )
		{
			int count = info.GetInt32( "Count" );
			for ( int i = 0; i < count; i++ )
				this.list.Add( info.GetValue( "Item" + i, typeof( MdiTabGroup ) ) );
		}

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "Count", this.list.Count );
			for ( int i = 0; i < this.list.Count; i++ )
				info.AddValue( "Item" + i, this.list[i] );
		}

		public MdiTabGroup this[ int index ]
		{
			get { return (MdiTabGroup)this.list[ index ]; }
		}

		public int Count { get { return this.list.Count; } }

		public bool Contains( MdiTabGroup tabGroup )
		{
			return this.list.Contains( tabGroup );
		}

		public int IndexOf( MdiTabGroup tabGroup )
		{
			return this.list.IndexOf( tabGroup );
		}

		internal void Insert( int index, MdiTabGroup tabGroup )
		{
			this.list.Insert( Math.Max( 0, Math.Min( index, this.list.Count ) ), tabGroup );
			this.NotifyChanged();
		}

		internal void Remove( MdiTabGroup tabGroup )
		{
			this.list.Remove( tabGroup );
			this.NotifyChanged();
		}

		internal void Clear()
		{
			this.list.Clear();
			this.NotifyChanged();
		}

		private void NotifyChanged()
		{
			if ( null != this.SubObjectPropChanged )
				this.SubObjectPropChanged( new PropChangeInfo( this, TabbedMdiPropertyIds.TabGroups, null ) );
		}

		/// <summary>
		/// The groups of this collection and all their descendants, parents before their children in the order
		/// they show; with leafOnly, only the groups that hold tabs rather than groups.
		/// </summary>
		public MdiTabGroup[] GetNestedTabGroups( bool leafOnly )
		{
			ArrayList result = new ArrayList();
			this.AddNestedTabGroups( result, leafOnly );
			return (MdiTabGroup[])result.ToArray( typeof( MdiTabGroup ) );
		}

		private void AddNestedTabGroups( ArrayList result, bool leafOnly )
		{
			foreach ( MdiTabGroup tabGroup in this.list )
			{
				if ( !leafOnly || !tabGroup.HasTabGroups )
					result.Add( tabGroup );

				if ( tabGroup.HasTabGroups )
					tabGroup.TabGroups.AddNestedTabGroups( result, leafOnly );
			}
		}

		public MdiTabGroupEnumerator GetEnumerator()
		{
			return new MdiTabGroupEnumerator( this );
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}

		void ICollection.CopyTo( Array array, int index ) { this.list.CopyTo( array, index ); }
		bool ICollection.IsSynchronized { get { return false; } }
		object ICollection.SyncRoot { get { return this.list; } }

		#region MdiTabGroupEnumerator

		/// <summary>Walks the groups of a collection as they were when it started.</summary>
		public class MdiTabGroupEnumerator : IEnumerator
		{
			private MdiTabGroup[] tabGroups;
			private int index = -1;

			internal MdiTabGroupEnumerator( MdiTabGroupsCollection collection )
			{
				this.tabGroups = (MdiTabGroup[])collection.list.ToArray( typeof( MdiTabGroup ) );
			}

			public object Current { get { return this.tabGroups[ this.index ]; } }

			public bool MoveNext()
			{
				return ++this.index < this.tabGroups.Length;
			}

			public void Reset()
			{
				this.index = -1;
			}
		}

		#endregion // MdiTabGroupEnumerator
	}

	#endregion // MdiTabGroupsCollection

	#region TabGroupExtentInfo

	/// <summary>A tab group and the extent it is about to get.</summary>
	internal class TabGroupExtentInfo
	{
		private MdiTabGroup tabGroup;
		private int newExtent;

		internal TabGroupExtentInfo( MdiTabGroup tabGroup, int newExtent )
		{
			this.tabGroup = tabGroup;
			this.newExtent = newExtent;
		}

		internal MdiTabGroup TabGroup { get { return this.tabGroup; } }
		internal int NewExtent { get { return this.newExtent; } }
		internal bool IsExtentDifferent { get { return this.newExtent != this.tabGroup.Extent; } }
	}

	/// <summary>The extents a resize is about to give to tab groups.</summary>
	internal class TabGroupExtentInfoCollection : IEnumerable
	{
		private ArrayList list;

		internal TabGroupExtentInfoCollection() : this( 10 )
		{
		}

		internal TabGroupExtentInfoCollection( int capacity )
		{
			this.list = new ArrayList( capacity );
		}

		internal void Add( MdiTabGroup tabGroup, int newExtent )
		{
			this.list.Add( new TabGroupExtentInfo( tabGroup, newExtent ) );
		}

		internal TabGroupExtentInfo this[ int index ]
		{
			get { return (TabGroupExtentInfo)this.list[ index ]; }
		}

		internal int Count { get { return this.list.Count; } }

		public IEnumerator GetEnumerator()
		{
			return this.list.GetEnumerator();
		}

		/// <summary>The data of the TabGroupResizing event for this resize.</summary>
		internal MdiTabGroupResizingEventArgs CreateTabGroupResizingArgs()
		{
			MdiTabGroup[] tabGroups = new MdiTabGroup[ this.list.Count ];
			int[] extents = new int[ this.list.Count ];

			for ( int i = 0; i < this.list.Count; i++ )
			{
				tabGroups[i] = this[i].TabGroup;
				extents[i] = this[i].NewExtent;
			}

			return new MdiTabGroupResizingEventArgs( tabGroups, extents );
		}
	}

	#endregion // TabGroupExtentInfo
}
