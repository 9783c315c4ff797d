using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;

/// <summary>
/// Prints a diagram's pages into pictures instead of to a printer (for the exporters): each page
/// becomes a bitmap (PNG) or a metafile, sized like the page and measured against the
/// exporter's graphics.
/// </summary>
public class DiagramPrintController : PrintController
{
	private Graphics m_measureGraphics;
	private bool m_portableNetworkGraphic;
	private ArrayList m_pages = new ArrayList();
	private Image m_currentImage;
	private Graphics m_currentGraphics;
	private Size m_renderArea = Size.Empty;
	private int m_sliceCount;

	public DiagramPrintController(Graphics measureGraphics, bool portableNetworkGraphic)
	{
		m_measureGraphics = measureGraphics;
		m_portableNetworkGraphic = portableNetworkGraphic;
	}

	/// <summary>
	/// Pictures of this controller are PNG bitmaps (else metafiles).
	/// </summary>
	public bool IsPortableNetworkGraphic
	{
		get {return m_portableNetworkGraphic;}
	}

	public override bool IsPreview
	{
		get {return true;}
	}

	/// <summary>
	/// The area of the page the diagram is drawn in (hundredths of an inch), and in how many
	/// slices it is printed.
	/// </summary>
	public void SetRenderArea(Size renderArea, int sliceCount)
	{
		m_renderArea = renderArea;
		m_sliceCount = sliceCount;
	}

	public Size RenderArea
	{
		get {return m_renderArea;}
	}

	public override Graphics OnStartPage(PrintDocument document, PrintPageEventArgs e)
	{
		base.OnStartPage(document, e);
		// The picture is the page's printed area (its render area), drawn at 100 dpi.
		int width = Math.Max(1, m_renderArea.Width);
		int height = Math.Max(1, m_renderArea.Height);
		if (m_portableNetworkGraphic)
		{
			Bitmap bitmap = new Bitmap(width, height);
			bitmap.SetResolution(100, 100);
			m_currentImage = bitmap;
			m_currentGraphics = Graphics.FromImage(bitmap);
			m_currentGraphics.Clear(Color.White);
		}
		else
		{
			IntPtr hdc = IntPtr.Zero;
			Graphics reference = m_measureGraphics != null ? m_measureGraphics : Graphics.FromImage(new Bitmap(1, 1));
			hdc = reference.GetHdc();
			try
			{
				m_currentImage = new Metafile(hdc, new RectangleF(0, 0, width, height), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
			}
			finally
			{
				reference.ReleaseHdc(hdc);
			}
			m_currentGraphics = Graphics.FromImage(m_currentImage);
		}
		m_currentGraphics.PageUnit = GraphicsUnit.Pixel;
		return m_currentGraphics;
	}

	public override void OnEndPage(PrintDocument document, PrintPageEventArgs e)
	{
		if (m_currentGraphics != null)
		{
			m_currentGraphics.Dispose();
			m_currentGraphics = null;
		}
		if (m_currentImage != null)
		{
			m_pages.Add(new PreviewPageInfo(m_currentImage, m_renderArea));
			m_currentImage = null;
		}
		base.OnEndPage(document, e);
	}

	/// <summary>
	/// The pictures of the pages printed so far, in order.
	/// </summary>
	public PreviewPageInfo[] GetPreviewPageInfo()
	{
		return (PreviewPageInfo[])m_pages.ToArray(typeof(PreviewPageInfo));
	}

	/// <summary>
	/// Forgets (and frees) the pictures printed so far.
	/// </summary>
	public void ReleasePreviewPages()
	{
		foreach (PreviewPageInfo page in m_pages)
			page.Image.Dispose();
		m_pages.Clear();
	}

	/// <summary>
	/// A page's picture as a stream (an enhanced metafile, or PNG for bitmap pages).
	/// </summary>
	public MemoryStream SaveMetafile(Image image)
	{
		MemoryStream stream = new MemoryStream();
		image.Save(stream, m_portableNetworkGraphic ? ImageFormat.Png : ImageFormat.Emf);
		stream.Position = 0;
		return stream;
	}
}
