using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ExceptionHandlerTests
	{
		[Fact]
		public void StandardIdsAndTheReportOfAnException()
		{
			Assert.Equal((int)Dalriza.StandardExceptionId.Argument, ExceptionHandler.GetStandardExceptionId(new ArgumentException()));
			Assert.Equal((int)Dalriza.StandardExceptionId.PreconditionException, ExceptionHandler.GetStandardExceptionId(new PreconditionException2("x")));
			Assert.Equal(0, ExceptionHandler.GetStandardExceptionId(new TimeoutException()));
			Assert.Equal(100, ExceptionHandler.GetStandardExceptionId(new ApplicationException()));
			Assert.Equal(-1, ExceptionHandler.GetStandardExceptionId(null));

			// The report's texts are hidden strings (left undecoded here): it grows by one block per inner exception.
			string single = ExceptionHandler.GetStandardExceptionMessage("App", 10, new InvalidOperationException("outer"), "while saving");
			string nested = ExceptionHandler.GetStandardExceptionMessage("App", 10, new InvalidOperationException("outer", new FormatException("inner")), "while saving");
			Assert.True(nested.Length > single.Length);
			Assert.Equal("zyc ZYX", ExceptionHandler.Encode("abx ABC"));
			Assert.Equal("outer", ExceptionHandler.Decode(ExceptionHandler.Encode("outer")));
		}

		[Fact]
		public void LogAndThrowKeepTheStateAndRethrow()
		{
			ExceptionHandler.ResetState();
			FormatException error = new FormatException("bad");
			Assert.Same(error, Assert.Throws<FormatException>(() => ExceptionHandler.LogAndThrow(7, error)));
			Assert.Equal(7, ExceptionHandler.LastExceptionId);
			int logged = ExceptionHandler.LastExceptionMessage.Length;
			Assert.True(logged > 0);

			Assert.Throws<FormatException>(() => ExceptionHandler.LogAndThrowWithDetails(8, error, "details"));
			Assert.Equal(8, ExceptionHandler.LastExceptionId);
			Assert.True(ExceptionHandler.LastExceptionMessage.Length > logged);
			ExceptionHandler.ResetState();
			Assert.Equal(-1, ExceptionHandler.LastExceptionId);
			Assert.Equal(string.Empty, ExceptionHandler.LastExceptionMessage);
		}

		[Fact]
		public void TraceLoggerWritesTheLoggedEntryToTrace()
		{
			StringWriter output = new StringWriter();
			TextWriterTraceListener listener = new TextWriterTraceListener(output);
			Trace.Listeners.Add(listener);
			try
			{
				int depth = TraceLogger.EntryStack.Count;
				TraceLogger.Push(Dalriza.LogLevel.Med, 1, 2);
				TraceLogger.Log("saved {0} items", 3);
				TraceLogger.PopAndWrite(false);
				TraceLogger.Push(Dalriza.LogLevel.Med, 1, 2);
				TraceLogger.Log("quiet");
				TraceLogger.PopAndWrite(true);
				Trace.Flush();
				Assert.Contains("saved 3 items", output.ToString());
				// a silent entry is dropped unwritten
				Assert.DoesNotContain("quiet", output.ToString());
				Assert.Equal(depth, TraceLogger.EntryStack.Count);
			}
			finally
			{
				Trace.Listeners.Remove(listener);
			}
		}
	}
}
