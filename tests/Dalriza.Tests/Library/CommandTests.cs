using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Dalriza.Command;
using Infragistics.Win.UltraWinToolbars;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class CommandTests
	{
		private const long RefreshId = 9001;
		private const long ChordId = 9002;
		private const long UnhandledId = 9004;

		private class Handler : CommandHandler
		{
			public ArrayList Calls = new ArrayList();
			private ChainedCommandRouter router;

			public Handler()
			{
				router = new ChainedCommandRouter(typeof(Handler), null, null);
			}

			public bool RouteCommand(CommandDefinition command, CommandHandleCode code, object param)
			{
				return router.Handle(this, command, code, param);
			}

			[ValueFlag(RefreshId)]
			private void OnRefresh(CommandDefinition command)
			{
				Calls.Add("refresh " + command.CommandId);
			}

			[ValueFlag(ChordId)]
			private void OnChord(CommandDefinition command)
			{
				Calls.Add("chord " + command.CommandId);
			}
		}

		private class Policy : ErrorPolicy
		{
			public Handler Target = new Handler();

			public override bool RouteCommand(CommandDefinition command, CommandHandleCode code, object param)
			{
				return Target.RouteCommand(command, code, param);
			}
		}

		private static void KeyDown(Keys key)
		{
			IMessageFilter filter = CommandRouter.GetInstance();
			Message message = Message.Create(System.IntPtr.Zero, (int)Dalriza.Common.Win32.WindowsMessages.WM_KEYDOWN, (System.IntPtr)(int)key, System.IntPtr.Zero);
			filter.PreFilterMessage(ref message);
		}

		[Fact]
		public void TheRouterRunsACommandOnAToolClickAndOnAShortcutOrChord()
		{
			CommandRouter router = CommandRouter.GetInstance();
			router.AddCommandWithKey("Refresh", RefreshId, "", Keys.F5);
			router.AddCommandWithKeyChord("Chord", ChordId, "", Keys.F6, Keys.F7);
			router.ReloadSchemes(false);

			using (Form form = new Form())
			using (UltraToolbarsManager manager = new UltraToolbarsManager())
			{
				manager.Tools.Add(new ButtonTool("Refresh"));
				UltraToolbar menu = new UltraToolbar("Main");
				menu.IsMainMenuBar = true;
				menu.Tools.Add(manager.Tools["Refresh"]);
				manager.Toolbars.Add(menu);
				manager.DockWithinContainer = form;

				Handler handler = new Handler();
				router.RegisterToolbarsManagerWithHandler(manager, handler);
				router.RegisterTool(RefreshId, manager, "Refresh");

				MenuStrip strip = form.MainMenuStrip;
				strip.Items["Refresh"].PerformClick();
				Assert.Equal(new object[] { "refresh " + RefreshId }, handler.Calls.ToArray());
				router.UnregisterToolbarsManager(manager);
			}

			Policy policy = new Policy();
			KeyDown(Keys.F5);
			KeyDown(Keys.F6);
			Assert.Equal(new object[] { "refresh " + RefreshId }, policy.Target.Calls.ToArray());
			KeyDown(Keys.F7);
			Assert.Equal(new object[] { "refresh " + RefreshId, "chord " + ChordId }, policy.Target.Calls.ToArray());
		}

		[Fact]
		public void TheUndoManagerUndoesAndRedoesInOrder()
		{
			ArrayList log = new ArrayList();
			UndoManager2 undo = new UndoManager2();
			undo.Record(new DelegateCommandAction("one", delegate { log.Add("undo one"); return false; }, delegate { log.Add("redo one"); return false; }));
			CompositeAction both = new CompositeAction("both");
			both.AddAction(new DelegateCommandAction("a", delegate { log.Add("undo a"); return false; }, delegate { log.Add("redo a"); return false; }));
			both.AddAction(new DelegateCommandAction("b", delegate { log.Add("undo b"); return false; }, delegate { log.Add("redo b"); return false; }));
			undo.Record(new ActionWrapper(both));

			undo.Undo();
			undo.Undo();
			undo.Redo();
			Assert.Equal(new object[] { "undo b", "undo a", "undo one", "redo one" }, log.ToArray());
			Assert.True(undo.HasUndo);
			Assert.True(undo.HasRedo);

			undo.Record(new DelegateCommandAction("no undo", null, null));
			Assert.False(undo.HasUndo);
			Assert.False(undo.HasRedo);
		}

		[Fact]
		public void KeyboardSchemesAreStoredAndLoadedBack()
		{
			CommandRouter router = CommandRouter.GetInstance();
			router.AddCommand("Saved", 9003, "");
			KeyboardMappingScheme scheme = new KeyboardMappingScheme("mine");
			scheme.AddShortcut(9003, new ShortcutKey(Keys.F9));
			router.AddScheme(scheme, true);
			router.ActivateScheme("mine");

			byte[] data = router.Serialize();
			router.RemoveScheme("mine");
			router.ActivateScheme(router.BaseScheme.GetName());
			Assert.Null(router.ActiveScheme.GetShortcuts(9003));

			router.Deserialize(data);
			Assert.Equal("mine", router.ActiveScheme.GetName());
			ShortcutKey loaded = (ShortcutKey)router.ActiveScheme.GetShortcuts(9003)[0];
			Assert.Equal(Keys.F9, loaded.KeyShortcut);
			router.ActivateScheme(router.BaseScheme.GetName());
		}

		[DllImport("libX11")]
		private static extern IntPtr XOpenDisplay(IntPtr name);

		[DllImport("libX11")]
		private static extern IntPtr XDefaultRootWindow(IntPtr display);

		[DllImport("libX11")]
		private static extern IntPtr XInternAtom(IntPtr display, string name, bool onlyIfExists);

		[DllImport("libX11")]
		private static extern int XChangeProperty(IntPtr display, IntPtr window, IntPtr property, IntPtr type, int format, int mode, ref IntPtr data, int count);

		[DllImport("libX11")]
		private static extern int XCloseDisplay(IntPtr display);

		/// <summary>Makes the form X's active window, as a window manager would (Xvfb runs none).</summary>
		private static void MakeActive(Form form)
		{
			IntPtr display = XOpenDisplay(IntPtr.Zero);
			IntPtr window = form.Handle;
			XChangeProperty(display, XDefaultRootWindow(display), XInternAtom(display, "_NET_ACTIVE_WINDOW", false), XInternAtom(display, "WINDOW", false), 32, 0, ref window, 1);
			XCloseDisplay(display);
		}

		[Fact]
		public void WhenIdleTheRouterDisablesTheActiveFormsToolsThatNoHandlerTakes()
		{
			CommandRouter router = CommandRouter.GetInstance();
			router.AddCommand("Refresh", RefreshId, "");
			router.AddCommand("Unhandled", UnhandledId, "");

			using (Form form = new Form())
			using (UltraToolbarsManager manager = new UltraToolbarsManager())
			{
				UltraToolbar menu = new UltraToolbar("Main");
				menu.IsMainMenuBar = true;
				manager.Toolbars.Add(menu);
				foreach (string key in new string[] { "Refresh", "Unhandled" })
				{
					manager.Tools.Add(new ButtonTool(key));
					menu.Tools.Add(manager.Tools[key]);
				}
				manager.DockWithinContainer = form;
				router.RegisterToolbarsManagerWithHandler(manager, new Handler());
				router.RegisterTool(RefreshId, manager, "Refresh");
				router.RegisterTool(UnhandledId, manager, "Unhandled");

				// the router refreshes when the message loop goes idle; the loop ends once it has
				bool active = false;
				Timer timer = new Timer();
				timer.Interval = 50;
				DateTime end = DateTime.Now.AddSeconds(5);
				timer.Tick += delegate
				{
					active |= (Form.ActiveForm == form);
					if (!manager.Tools["Unhandled"].SharedProps.Enabled || (DateTime.Now > end))
					{
						timer.Stop();
						form.Close();
					}
				};
				form.Shown += delegate { MakeActive(form); timer.Start(); };
				Application.Run(form);
				timer.Dispose();

				Assert.True(active);
				Assert.False(manager.Tools["Unhandled"].SharedProps.Enabled);
				Assert.True(manager.Tools["Refresh"].SharedProps.Enabled);
				router.UnregisterToolbarsManager(manager);
			}
		}
	}
}
