using System;
using System.Collections;
using System.Windows.Forms;
using SequenceDiagramEditor;

namespace Dalriza.Tests.Shell
{
	/// <summary>
	/// Runs the program as Main does while a timer steps the test through its windows (a timer,
	/// not Application.Idle: a busy window keeps idle from coming). A run that does not end
	/// within the time limit has its windows closed, so a test fails instead of hanging.
	/// </summary>
	internal static class ProgramDriver
	{
		private const int TimeLimitTicks = 600;

		public static void Run(EventHandler step)
		{
			int ticks = 0;
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate(object sender, EventArgs e)
			{
				if (++ticks > TimeLimitTicks)
				{
					timer.Stop();
					foreach (Form form in new ArrayList(Application.OpenForms))
					{
						form.Close();
					}
					return;
				}
				step(sender, e);
			};

			timer.Start();
			try
			{
				new ApplicationController().Run();
			}
			finally
			{
				timer.Stop();
				timer.Dispose();
			}
		}
	}
}
