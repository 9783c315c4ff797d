using System.Collections;
using System.Data;
using System.Text;

namespace Dalriza.Record
{
	/// <summary>
	/// What to select from a record table: column filters (all must hold), sort columns and relations.
	/// </summary>
	public class RecordSelectCriteria
	{
		private ArrayList filters = new ArrayList();
		private ArrayList sorts = new ArrayList();
		private ArrayList relations = new ArrayList();

		public RecordSelectCriteria()
		{
		}

		public RecordSelectCriteria(RecordSelectFilter filter)
		{
			filters.Add(filter);
		}

		public ArrayList GetFilters()
		{
			return filters;
		}

		public RecordSelectFilter GetFilter(int index)
		{
			return (RecordSelectFilter)filters[index];
		}

		/// <summary>The names of the columns to sort by.</summary>
		public ArrayList GetSorts()
		{
			return sorts;
		}

		/// <summary>The related tables to select through.</summary>
		public ArrayList GetRelations()
		{
			return relations;
		}

		/// <summary>Writes the filters as a data table filter expression, but for those of the equality operator (see Matches).</summary>
		public string ToFilterExpression()
		{
			StringBuilder expression = new StringBuilder();
			foreach (RecordSelectFilter filter in filters)
			{
				if (filter.IsEqualOperator)
					continue;
				if (expression.Length > 0)
					expression.Append(" AND ");
				expression.Append(filter.ToFilterExpression());
			}
			return expression.Length > 0 ? expression.ToString() : null;
		}

		/// <summary>Whether the row's values equal those of every filter of the equality operator.</summary>
		public bool Matches(DataRow row)
		{
			foreach (RecordSelectFilter filter in filters)
				if (filter.IsEqualOperator && !filter.Matches(row))
					return false;
			return true;
		}
	}
}
