using System;

/// <summary>
/// Fills a report template: finds each field in turn and puts the value of the report variable it names in its place
/// (plain text for a string, formatted text for a ReportValue, nothing for an unknown name).
/// </summary>
public abstract class ReportProcessorBase : IDisposable
{
	private ScopedVariables variables = new ScopedVariables(null);
	private int position;

	/// <summary>The variables the fields name.</summary>
	public ScopedVariables Variables
	{
		get { return variables; }
		set { variables = value; }
	}

	public abstract void LoadTemplate(string txt);
	public abstract void LoadTemplateFromString(string txt);
	public abstract int LoadSubReport(ReportProcessorBase subreport);
	public abstract void SetLeftIndent(int indent);
	public abstract void DeleteNextChar(int len);
	protected abstract ReportField FindNextField(ref int pos);
	protected abstract int SubstituteField(ReportField field, int current);
	protected abstract int SubstituteSpecialField(ReportField field, int current);
	protected abstract void CompleteReportProcessing();
	protected abstract int SkipReport(int index, int endpos);

	/// <summary>Fills every field from the current position on.</summary>
	public virtual void ProcessReport()
	{
		int pos = CurrentPosition();
		ReportField field;
		while ((field = FindNextField(ref pos)) != null)
		{
			if (GetFieldValue(field) is ReportValue)
				pos = SubstituteSpecialField(field, pos);
			else
				pos = SubstituteField(field, pos);
			StartPosition(pos);
		}
		CompleteReportProcessing();
	}

	/// <summary>The position the next field is looked for from.</summary>
	protected int CurrentPosition()
	{
		return position;
	}

	protected void StartPosition(int pos)
	{
		position = pos;
	}

	/// <summary>Gets the value of the variable the field names: a ReportValue, a string, or null.</summary>
	protected virtual object GetFieldValue(ReportField field)
	{
		if (variables.HasField(field.Name))
			return variables.GetField(field.Name);
		if (variables.HasString(field.Name))
			return variables.GetString(field.Name);
		return null;
	}

	/// <summary>Gets the text the field's value shows.</summary>
	protected virtual string GetFieldValueString(ReportField field, object value)
	{
		return value == null ? null : value.ToString();
	}

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected virtual void Dispose(bool disposing)
	{
	}
}
