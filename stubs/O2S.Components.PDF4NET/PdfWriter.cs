// Stands in for the PDF library (O2S.Components.PDF4NET): the writer of the file's objects,
// cross-reference table and trailer.
using System;
using System.Collections;
using System.IO;
using System.Text;

namespace O2S.Components.PDF4NET
{
	internal partial class PdfWriter
	{
		private readonly Stream m_output;
		private readonly Hashtable m_offsets = new Hashtable();
		private int m_next = 1;
		private long m_position;

		public PdfWriter(Stream output)
		{
			m_output = output;
			Write("%PDF-1.4\n%\u00e2\u00e3\u00cf\u00d3\n");
		}

		public int Reserve()
		{
			return m_next++;
		}

		public void WriteObject(int id, string body)
		{
			m_offsets[id] = m_position;
			Write(id + " 0 obj\n" + body + "\nendobj\n");
		}

		/// <summary>
		/// Writes a stream object; dictionary is the start of its dictionary ("&lt;&lt;" and entries).
		/// </summary>
		public void WriteStream(int id, string dictionary, byte[] data)
		{
			m_offsets[id] = m_position;
			Write(id + " 0 obj\n" + dictionary + " /Length " + data.Length + " >>\nstream\n");
			WriteBytes(data);
			Write("\nendstream\nendobj\n");
		}

		public void Finish(int rootId)
		{
			long xref = m_position;
			StringBuilder table = new StringBuilder();
			table.Append("xref\n0 ").Append(m_next).Append("\n0000000000 65535 f \n");
			for (int id = 1; id < m_next; id++)
			{
				long offset = m_offsets.ContainsKey(id) ? (long)m_offsets[id] : 0;
				table.Append(offset.ToString("0000000000")).Append(m_offsets.ContainsKey(id) ? " 00000 n \n" : " 00000 f \n");
			}
			table.Append("trailer\n<< /Size ").Append(m_next).Append(" /Root ").Append(rootId).Append(" 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
			Write(table.ToString());
			m_output.Flush();
		}

		/// <summary>
		/// A PDF literal string: the text in the Windows code page, with ( ) \ escaped.
		/// </summary>
		public static string Literal(string text)
		{
			StringBuilder literal = new StringBuilder("(");
			foreach (char c in text == null ? string.Empty : text)
			{
				if (c == '(' || c == ')' || c == '\\')
					literal.Append('\\').Append(c);
				else if (c == '\r' || c == '\n')
					literal.Append(' ');
				else
					literal.Append(c);
			}
			return literal.Append(')').ToString();
		}

		private void Write(string text)
		{
			WriteBytes(Encoding.GetEncoding(1252).GetBytes(text));
		}

		private void WriteBytes(byte[] data)
		{
			m_output.Write(data, 0, data.Length);
			m_position += data.Length;
		}
	}
}
