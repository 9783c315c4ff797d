// Stand-in for the control suite's printing library (Infragistics.Win.Printing): the print
// document base the grid's print document derives from. It is a framework PrintDocument that
// keeps its settings through an ObjectStreamer, raises PagePrinted after each page and works
// out the page body (the page's margin bounds).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.Serialization;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;

namespace Infragistics.Win.Printing
{
	public delegate void PagePrintedEventHandler(object sender, PagePrintedEventArgs e);

	public partial class PagePrintedEventArgs : EventArgs
	{
		private readonly int pageNumber;
		private bool hasMorePages;

		public PagePrintedEventArgs(int pageNumber, bool hasMorePages)
		{
			this.pageNumber = pageNumber;
			this.hasMorePages = hasMorePages;
		}

		public int PageNumber { get { return this.pageNumber; } }
		/// <summary>True when another page follows; a handler may say so.</summary>
		public bool HasMorePages { get { return this.hasMorePages; } set { this.hasMorePages = value; } }
	}

	public enum UltraPrintDocumentPropertyIds { Reset = 1, Page, Header, Footer }

	public partial class UltraPrintDocument : PrintDocument
	{
		private int pageNumber;

		public UltraPrintDocument() : this(null) { }

		public UltraPrintDocument(IContainer container)
		{
			if (container != null)
				container.Add(this);
			this.Reset(false);
		}

		public event PagePrintedEventHandler PagePrinted;
		public event Infragistics.Shared.PropertyChangedEventHandler PropertyChanged;

		public int PageNumber { get { return this.pageNumber; } }

		/// <summary>True when pages may differ in the size of their body.</summary>
		protected virtual bool SupportsVariableSectionSize { get { return false; } }

		protected void NotifyPropChange(Enum propId)
		{
			Infragistics.Shared.PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null)
				handler(this, new Infragistics.Shared.PropertyChangedEventArgs(new PropChangeInfo(this, propId, null)));
		}

		/// <summary>Throws when the value is not a member of the enum.</summary>
		protected void VerifyEnumPropertyIsValid(Type enumType, int value)
		{
			if (!Enum.IsDefined(enumType, value))
				throw new InvalidEnumArgumentException("value", value, enumType);
		}

		/// <summary>Puts the settings back to their defaults.</summary>
		public virtual void Reset(bool deserializing)
		{
			if (!deserializing)
				this.NotifyPropChange(UltraPrintDocumentPropertyIds.Reset);
		}

		/// <summary>Writes the document's settings into the streamer.</summary>
		protected virtual void GetObjectData(ObjectStreamer streamer)
		{
			if (this.DocumentName != "document")
				streamer.Dictionary.Add("DocumentName", this.DocumentName);
		}

		/// <summary>Reads one setting written by GetObjectData.</summary>
		protected virtual void DeserializeProperty(SerializationEntry entry)
		{
			if (entry.Name == "DocumentName")
				this.DocumentName = (string)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(string), this.DocumentName);
		}

		/// <summary>The size of the page body: the page less the margins.</summary>
		protected Size CalculatePageBodyArea(Size pageSize)
		{
			Margins margins = this.DefaultPageSettings.Margins;
			return new Size(Math.Max(0, pageSize.Width - margins.Left - margins.Right), Math.Max(0, pageSize.Height - margins.Top - margins.Bottom));
		}

		protected override void OnBeginPrint(PrintEventArgs e)
		{
			this.pageNumber = 0;
			base.OnBeginPrint(e);
		}

		protected override void OnPrintPage(PrintPageEventArgs e)
		{
			this.pageNumber++;
			base.OnPrintPage(e);
			PagePrintedEventArgs printed = new PagePrintedEventArgs(this.pageNumber, e.HasMorePages);
			this.OnPagePrinted(printed);
			e.HasMorePages = printed.HasMorePages;
		}

		protected virtual void OnPagePrinted(PagePrintedEventArgs e)
		{
			PagePrintedEventHandler handler = this.PagePrinted;
			if (handler != null)
				handler(this, e);
		}

		protected override void OnEndPrint(PrintEventArgs e)
		{
			base.OnEndPrint(e);
			this.OnPrintEnded();
		}

		/// <summary>Called once printing has finished.</summary>
		protected virtual void OnPrintEnded() { }
	}
}
