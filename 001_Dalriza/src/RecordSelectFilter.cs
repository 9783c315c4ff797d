using System;
using System.Data;
using System.Globalization;

/// <summary>
/// A condition on one column of a record table: the column, an operator and a value.
/// </summary>
public class RecordSelectFilter
{
	/// <summary>The operator of equality (a column index can select by it).</summary>
	public static readonly string EqualOperator = StringTable.a("g");

	private string columnName;
	private string op;
	private object value;

	public RecordSelectFilter(string columnName, string op, object value)
	{
		this.columnName = columnName;
		this.op = op;
		this.value = value;
	}

	public string ColumnName
	{
		get { return columnName; }
	}

	public string Operator
	{
		get { return op; }
	}

	public object Value
	{
		get { return value; }
	}

	/// <summary>Whether the operator is the one a column index selects by, which no expression spells.</summary>
	public bool IsEqualOperator
	{
		get { return op == EqualOperator; }
	}

	/// <summary>Whether the row's value equals the filter's, as a column index matches them.</summary>
	public bool Matches(DataRow row)
	{
		return Equals(row[columnName], value);
	}

	/// <summary>Writes the condition as a data table filter expression, its operator as it is.</summary>
	public string ToFilterExpression()
	{
		string text = value is string ? "'" + ((string)value).Replace("'", "''") + "'" : Convert.ToString(value, CultureInfo.InvariantCulture);
		return "[" + columnName + "] " + op + " " + text;
	}
}
