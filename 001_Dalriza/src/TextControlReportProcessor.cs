using System.Windows.Forms;
using System;
using TXTextControl;

    /// <summary>
    /// Summary description for TextControlReportProcessor.
    /// </summary>
    public class TextControlReportProcessor : ReportProcessorBase
    {
        private TextControl txtControl;

		#region + Construction/Destruction +

        public TextControlReportProcessor()
		{
			txtControl = new TextControl();
			txtControl.CreateControl();
		}
        #endregion

        #region + Implementation +

        public override void LoadTemplate(string txt)
        {
            txtControl.Clear();
            txtControl.Load(txt, StreamType.InternalUnicodeFormat);
        }

        public override void LoadTemplateFromString(string txt)
        {
            txtControl.Clear();
            txtControl.Load(txt, StringStreamType.InternalUnicodeFormat);
        }

        public override int LoadSubReport(ReportProcessorBase subreport)
        {
            if (subreport is TextControlReportProcessor)
            {
                ((TextControlReportProcessor)subreport).TextControl.Save(
                    out string sub,
                    StringStreamType.InternalUnicodeFormat);
                TextControl.Selection.Start = CurrentPosition();
                TextControl.Selection.Length = 0;
                TextControl.Selection.Load(
                    sub,
                    StringStreamType.InternalUnicodeFormat);
                StartPosition(TextControl.Selection.Start);
            }
            return CurrentPosition();
        }

        public override void SetLeftIndent(int indent)
        {
            indent = ApplicationHost.CalculationHelper.InchToTwip100(indent);
            txtControl.ParagraphFormat.LeftIndent = indent;
        }

        public override void DeleteNextChar(int len)
        {
            txtControl.Selection.Start = CurrentPosition();
            txtControl.Selection.Length = len;
			txtControl.Selection.Text = StringTable.Get("");
        }

        protected override void Dispose(bool disposing)
        {
            // Clean up any resources being used.
            if (disposing && txtControl != null)
            {
                txtControl.Dispose();
                txtControl = null;
            }
            base.Dispose(disposing);
        }

        protected virtual ReportField CompleteFieldCreation(ReportField field, string fieldText, int index)
        {
            field.Parse(fieldText, index);
            return field;
        }

        protected override ReportField FindNextField(ref int pos)
        {
            // look for marker
            int start = txtControl.Find(
                StringTable.Get("\u0001{"),
                pos,
                FindOptions.NoMessageBox);

            if (start >= 0)
            {
                // look for end
                int end = txtControl.Find(
                    StringTable.Get("{\u0007"),
                    start,
                    FindOptions.NoMessageBox);

                if (end >= 0)
                {
                    // adjust end
                    end = end + 2;

                    // select field string
                    txtControl.Selection.Start = start;
                    txtControl.Selection.Length = end - start;

                    int index = 0;
                    string fieldText = txtControl.Selection.Text;

                    ReportField field = ReportField.CreateField(
                        fieldText,
                        ref index,
                        start,
                        end);

                    field = CompleteFieldCreation(field, fieldText, index);

                    // move current position
                    pos = end;

                    return field;
                }                    
            }

            return null;
        }

		protected override int SubstituteField(ReportField field, int current)
		{
			int sub = field.GetStart();
			txtControl.Selection.Start = field.GetStart();
			txtControl.Selection.Length = field.GetEnd() - field.GetStart();

			object fieldValue = GetFieldValue(field);
			if (fieldValue == null)
			{
				txtControl.Selection.Text = string.Empty;
			}
			else
			{
				string fieldValueString = GetFieldValueString(field, fieldValue);

				if (fieldValueString != null)
				{
                    txtControl.Selection.Text = fieldValueString;
					sub = sub + MeasureFieldLength(fieldValueString);
				}
                else
                {
                    txtControl.Selection.Text = string.Empty;
                }
			}
			return sub;
		}

		protected int MeasureFieldLength(string fullString)
		{            
			if (ApplicationHost.SubstituteFieldMarker.Length > 1 && fullString.IndexOf(ApplicationHost.SubstituteFieldMarker) >= 0)
			{
				char isearch = ApplicationHost.SubstituteFieldMarker[0];
				int subtract = 0;
				foreach (char cVal in fullString)
				{
					if (cVal.Equals(isearch))
					{
						subtract++;
					}
				}
				return fullString.Length - (subtract * (ApplicationHost.SubstituteFieldMarker.Length - 1));
			}

			return fullString.Length;
		}
		

		protected override int SubstituteSpecialField(ReportField field, int current)
		{
			int sub = field.GetStart();
			txtControl.Selection.Start = field.GetStart();
			txtControl.Selection.Length = field.GetEnd() - field.GetStart();

			object fieldValue = GetFieldValue(field);
			if (fieldValue == null)
			{
				txtControl.Selection.Text = string.Empty;
			}
			else
			{
				string fieldValueString = GetFieldValueString(field, fieldValue);

				if (fieldValueString != null && fieldValueString.Length > 0)
				{
                    txtControl.Selection.Text = string.Empty;
					txtControl.Selection.Load(fieldValueString, 
						StringStreamType.InternalUnicodeFormat);
					sub = sub + txtControl.Selection.Length;
				}
                else
                {
                    txtControl.Selection.Text = string.Empty;
                }
			}
			return sub;
		}

		protected override void CompleteReportProcessing()
		{
		}

		protected override int SkipReport(int index, int endpos)
		{
            TextControl.Selection.Start = index;
			TextControl.Selection.Length = endpos - index;
            TextControl.Selection.Text = StringTable.Get("");
			return index;
		}


        #endregion

        #region + Properties +

        public virtual TextControl TextControl
        {
            get
            {
                return txtControl;
            }
        }

        #endregion
    }
