/*
 * Routes keyboard shortcuts and toolbar events to command handlers in a Windows Forms application.
 * A single shared instance registers itself as an application message filter and idle handler.
 * Key-down messages pass through ShouldHandleKey and then ProcessCommandShortcut, which looks up
 * shortcuts for the current context and either runs a command or, for two-key chords, saves the
 * matches and waits for the next key. Registered toolbar managers keep a table from stripped tool
 * key to CommandDefinition, so their events map back to commands and are sent to a CommandHandler
 * as Execute, CanExecute, UpdateUI or NotifyEvent; if the handler does not claim a call, the
 * ErrorPolicy instance gets it. Keyboard mapping schemes are cached by name, and ActivateScheme
 * rebuilds every command's shortcuts and the key matcher from the active one. The flags
 * m_uiUpdateBit and m_updatingUI are saved, set and restored around status refreshes, so clicks
 * and new notifications that arrive meanwhile are ignored.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using System.Security;
using System.Security.Permissions;
using System.IO;
using System.ComponentModel;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win;
using Infragistics.Shared;

using Dalriza.Command;
using Dalriza.Common;

public sealed class CommandRouter : System.Windows.Forms.IMessageFilter
{
	/// <summary>
	/// Callback for VisitTools: it returns true and sets commandId when the given tool should be
	/// bound to that command.
	/// </summary>
	public delegate bool ToolVisitor(ToolBase tool, out long commandId);

	/// <summary>
	/// Written into a tool's reflected fields by UpdateKeyboardBindingForTool. This class never
	/// assigns it, so it keeps the enum's default value.
	/// </summary>
	private static Shortcut m_noShortcut;
	/// <summary>
	/// Identifies the stream that Serialize writes through BinaryStoreWriter.
	/// </summary>
	private static readonly Guid m_schemeStreamId;
	/// <summary>
	/// These three reflected fields are looked up lazily on the first call to
	/// UpdateKeyboardBindingForTool. All three must resolve before any of them is written.
	/// </summary>
	private FieldInfo s_shortcutField;
	private FieldInfo s_descriptionField;
	private FieldInfo s_noShortcutField;
	/// <summary>
	/// The scheme that shortcuts are read from and that the Bind* and AddCommandWith* methods write
	/// to. ActivateScheme replaces it.
	/// </summary>
	private KeyboardMappingScheme m_keyboardMappingScheme;
	/// <summary>
	/// Set once in the constructor to the initial scheme and never changed afterwards. Loaded
	/// schemes take it as their base, and ReloadSchemes ensures it lists every command.
	/// </summary>
	private KeyboardMappingScheme m_baseKeyboardMappingScheme;
	/// <summary>
	/// Lazily created by GetInstance.
	/// </summary>
	private static CommandRouter s_instance;
	/// <summary>
	/// Updated with every message PreFilterMessage sees, including while suspended, and exposed as
	/// CurrentMessage.
	/// </summary>
	private static MessageState m_messageState;
	/// <summary>
	/// Set by ExecuteWithArguments. PopContext copies it into lastCommandArguments but does not
	/// clear it.
	/// </summary>
	internal static string[] commandArguments;
	internal string[] lastCommandArguments;
	/// <summary>
	/// Created by the first AddScheme call and shared by all instances. It fires UpdateUI every 250
	/// ms.
	/// </summary>
	internal static IDisposable idleTimer;
	/// <summary>
	/// Maps each registered manager to a Hashtable from stripped tool key to CommandDefinition.
	/// Having an entry here is what counts as being registered.
	/// </summary>
	private Hashtable m_activeToolbarManagers = new Hashtable();
	/// <summary>
	/// Maps a manager to the CommandHandler chosen for it, which may be null.
	/// RetrieveToolbarManagerClient falls back to the active form chain in that case.
	/// </summary>
	private Hashtable m_handlersForActiveToolbarManagers = new Hashtable();
	/// <summary>
	/// Maps a manager to its IStatusStateManager. GetHandlerForToolbarManager also tries the MDI
	/// parent manager.
	/// </summary>
	private Hashtable m_statusStateManagers = new Hashtable();
	/// <summary>
	/// Built only by ActivateScheme. A binding added to a scheme is not matched until the scheme is
	/// activated again.
	/// </summary>
	private ChordMatcher m_keyToShortcutsMap = new ChordMatcher();
	/// <summary>
	/// Keyed by CommandId. Registering the same id again replaces the earlier definition.
	/// </summary>
	private Hashtable m_commandInstances = new Hashtable();
	private Hashtable m_contexts = new Hashtable();
	/// <summary>
	/// Holds the ids of commands that receive NotifyEvent calls for tool events. The stored value
	/// is always true; only the key's presence matters.
	/// </summary>
	private Hashtable m_activeCommands = new Hashtable();
	private Hashtable m_cachedKeyboardMappingSchemes = new Hashtable();
	/// <summary>
	/// While true, EH_ToolClick ignores clicks.
	/// </summary>
	private bool m_uiUpdateBit = false;
	/// <summary>
	/// While true, RouteNotifyEvent refuses to send anything.
	/// </summary>
	private bool m_updatingUI = false;
	/// <summary>
	/// The top entry is CurrentContext. PushContext and PopContext must be paired.
	/// </summary>
	private Stack m_contextStack = new Stack();
	private bool m_commandsEnabled = true;
	/// <summary>
	/// True between the first and second key of a chord. m_firstChord and m_savedChordMatches hold
	/// the first key and the two-key shortcuts it matched.
	/// </summary>
	private bool m_bProcessingChord = false;
	private Keys m_firstChord = Keys.None;
	private ArrayList m_savedChordMatches = new ArrayList();
	/// <summary>
	/// Backs Suspended. While true, PreFilterMessage passes every message through without
	/// processing it.
	/// </summary>
	private bool m_bFilterOutMessages = false;
	private bool m_allowCustomizing = true;
	private ToolbarStyle m_defaultStyle = ToolbarStyle.Office2003;
	/// <summary>
	/// Counts Application.Idle events. EH_ApplicationIdle tests it at multiples of 50.
	/// </summary>
	internal int idleTickCount = 0;
	/// <summary>
	/// Together with m_lastTime, this limits idle toolbar refreshes to about one per second unless
	/// a refresh is forced.
	/// </summary>
	private bool m_bForceUpdateUI = false;
	private DateTime m_lastTime = DateTime.Now;

	/// <summary>
	/// Hooks idle processing and message filtering for the whole application. It then creates the
	/// initial scheme and marks it non-custom, so Serialize never writes it. That scheme becomes
	/// both the active and the base scheme, and AddScheme starts the shared timer.
	/// </summary>
	public CommandRouter()
	{
		System.Windows.Forms.Application.Idle += new System.EventHandler(this.EH_ApplicationIdle);
		System.Windows.Forms.Application.AddMessageFilter(this);
		KeyboardMappingScheme scheme = new KeyboardMappingScheme(StringTable.a("\u0001>?<;/6.\u0007"));
		scheme.SetCustom(false);
		this.AddScheme(scheme, true);
		m_keyboardMappingScheme = scheme;
		m_baseKeyboardMappingScheme = scheme;
	}

	/// <summary>
	/// The lock makes sure only one instance is created when several threads race on the first
	/// call. Later calls return the stored instance.
	/// </summary>
	public static CommandRouter GetInstance()
	{
		lock(typeof(CommandRouter))
		{
			if(s_instance == null)
			{
				s_instance = new CommandRouter();
			}
		}
		return s_instance;
	}

	/// <summary>
	/// Looks up a localized format string by a key from StringTable and fills in the single
	/// argument. The default text, also from StringTable, is used when no localized text is found.
	/// </summary>
	public static string InvokeWithArgument(string argument)
	{
		string key = StringTable.a("\u001F\t\r\u0005\u0019577;4>\u0017;4;=?(\u0005\r;3.34=\u001C5(\u001925(>\t.(34=");
		string defaultText = StringTable.a("");
		object[] args = new object[1];
		args[0] = argument;
		return LocalizedText.Format(key, defaultText, args);
	}

	/// <summary>
	/// Same as InvokeWithArgument, but with a second key and two arguments in order.
	/// </summary>
	public static string InvokeWithArguments(string first, string second)
	{
		string key = StringTable.a("\u001F\t\r\u0005\u0019577;4>\u0017;4;=?(\u0005\u001925(>\u00145.\u001C5/4>\t.(34=");
		string defaultText = StringTable.a("");
		object[] args = new object[2];
		args[0] = first;
		args[1] = second;
		return LocalizedText.Format(key, defaultText, args);
	}

	// '''<summary>
	// '''Filters out a message before it is dispatched.
	// '''</summary>
	// '''<param name="m">The message to be dispatched. You cannot modify this message.</param>
	// '''<returns>True to filter the message and stop it from being dispatched; false to allow the message to continue to the next filter or control.</returns>
	// '''<remarks>
	// '''The IMessageFilter instance will filter out WM_KEYDOWN messages
	// '''when processing a chord.  It also supports command completion
	// '''cancelation upon pressing the Esc key.
	// '''</remarks>
	bool System.Windows.Forms.IMessageFilter.PreFilterMessage(ref System.Windows.Forms.Message m)
	{
		try
		{
			// The message is captured before the suspend check, so CurrentMessage stays current
			// even while the filter is suspended.
			m_messageState.Capture(ref m);

			// Returning false lets the message go through normal dispatch, so no shortcut handling
			// happens while Suspended is true.
			if(m_bFilterOutMessages == true)
			{
				return false;
			}

			// The incoming message is a keydown message - check for both keydown and syskeydown
			Dalriza.Common.Win32.WindowsMessages msg = (Dalriza.Common.Win32.WindowsMessages) m.Msg;
			if(msg == Dalriza.Common.Win32.WindowsMessages.WM_KEYDOWN || msg == Dalriza.Common.Win32.WindowsMessages.WM_SYSKEYDOWN)
			{
				// For key-down messages WParam carries the virtual key code. Modifiers are read
				// from Control.ModifierKeys on the next line, not from the message.
				int keycodeunsigned = (int) m.WParam;
				// This snapshot is needed because ProcessCommandShortcut clears m_bProcessingChord
				// when it handles the second key of a chord.
				bool bChordMatch = m_bProcessingChord;
				System.Windows.Forms.Keys key = System.Windows.Forms.Control.ModifierKeys;
				if(ShouldHandleKey(keycodeunsigned, key, m_bProcessingChord) == false)
				{
					// Escape is rejected by ShouldHandleKey, so aborting a pending chord has to be
					// checked here. The Escape press itself is consumed.
					if(m_bProcessingChord == true && keycodeunsigned == (int) System.Windows.Forms.Keys.Escape)
					{
						// Abort command routing for chords.
						this.AbortProcessingCommandChord();
						return true;
					}
					return false;
				}

				// Try to match this against known key shortcuts and instantiate any commands.
				if(this.ProcessCommandShortcut(keycodeunsigned, key) == true)
				{
					return true;
				}

				// It is necessary to not eat the first key stroke of a chord but to eat the second.
				if(bChordMatch == true)
				{
					return true;
				}

				// Ctrl+Shift+F12 is consumed even when no shortcut matched it. F12 always passes
				// ShouldHandleKey, so execution reaches this point for that combination.
				if(keycodeunsigned == (int) System.Windows.Forms.Keys.F12 && (key & System.Windows.Forms.Keys.Control) != 0 && (key & System.Windows.Forms.Keys.Shift) != 0)
				{
					return true;
				}
			}
			return false;
		}
		catch(Exception exc)
		{
			// Any failure is reported and the message is let through, so an exception from a
			// handler does not block keyboard input.
			ErrorPolicy.GetInstance().ReportError(exc, true);
			return false;
		}
	}

	/// <summary>
	/// Only the key-code bits are examined. Modifier, lock, mouse, browser and media keys are
	/// rejected. F1 to F24 are always accepted. Other keys are accepted when Ctrl or Alt is held,
	/// Backspace without them is rejected, and anything else is accepted only while a chord is
	/// pending. The bool tested at the end is the parameter, not the field. Example: 'A' alone
	/// gives false, Ctrl+A gives true, and 'A' after a chord's first key gives true.
	/// </summary>
	public static bool ShouldHandleKey(int keycodeunsigned, System.Windows.Forms.Keys key, bool m_bProcessingChord)
	{
		System.Windows.Forms.Keys keysonly = (System.Windows.Forms.Keys) (keycodeunsigned & ((int) System.Windows.Forms.Keys.KeyCode));
		switch(keysonly)
		{
			case Keys.None:
			case Keys.LButton:
			case Keys.RButton:
			case Keys.Cancel:
			case Keys.MButton:
			case Keys.XButton1:
			case Keys.XButton2:
			case Keys.ShiftKey:
			case Keys.ControlKey:
			case Keys.Menu:
			case Keys.CapsLock:
			case Keys.Escape:
			case Keys.Select:
			case Keys.Execute:
			case Keys.PrintScreen:
			case Keys.LWin:
			case Keys.RWin:
			case Keys.Apps:
			case Keys.Separator:
			case Keys.NumLock:
			case Keys.Scroll:
			case Keys.LShiftKey:
			case Keys.RShiftKey:
			case Keys.LControlKey:
			case Keys.RControlKey:
			case Keys.LMenu:
			case Keys.RMenu:
			case Keys.BrowserBack:
			case Keys.BrowserForward:
			case Keys.BrowserRefresh:
			case Keys.BrowserStop:
			case Keys.BrowserSearch:
			case Keys.BrowserFavorites:
			case Keys.BrowserHome:
			case Keys.VolumeMute:
			case Keys.VolumeDown:
			case Keys.VolumeUp:
			case Keys.MediaNextTrack:
			case Keys.MediaPreviousTrack:
			case Keys.MediaStop:
			case Keys.MediaPlayPause:
			case Keys.LaunchMail:
			case Keys.SelectMedia:
			case Keys.LaunchApplication1:
			case Keys.LaunchApplication2:
			case Keys.Attn:
			case Keys.Exsel:
			case Keys.Alt:
				return false;
			case Keys.F1:
			case Keys.F2:
			case Keys.F3:
			case Keys.F4:
			case Keys.F5:
			case Keys.F6:
			case Keys.F7:
			case Keys.F8:
			case Keys.F9:
			case Keys.F10:
			case Keys.F11:
			case Keys.F12:
			case Keys.F13:
			case Keys.F14:
			case Keys.F15:
			case Keys.F16:
			case Keys.F17:
			case Keys.F18:
			case Keys.F19:
			case Keys.F20:
			case Keys.F21:
			case Keys.F22:
			case Keys.F23:
			case Keys.F24:
				return true;
		}
		if(((key & System.Windows.Forms.Keys.Control) != 0)|| ((key & System.Windows.Forms.Keys.Alt) != 0))
		{
			return true;
		}
		if(keysonly == System.Windows.Forms.Keys.Back)
		{
			return false;
		}
		return m_bProcessingChord;
	}

	/// <summary>
	/// Creates a root context with no parent. Adding an existing id replaces that context.
	/// </summary>
	public void AddContext(long contextId, string title)
	{
		ActionNode context = new ActionNode(null, title, contextId);
		m_contexts[contextId] = context;
	}

	/// <summary>
	/// If the parent id is unknown, GetContext returns null and the new context is created without
	/// a parent, just as AddContext would create it.
	/// </summary>
	public void AddChildContext(long contextId, string title, long parentContextId)
	{
		ActionNode parent = this.GetContext(parentContextId);
		ActionNode context = new ActionNode(parent, title, contextId);
		m_contexts[contextId] = context;
	}

	public ActionNode GetContext(long contextId)
	{
		return (ActionNode) m_contexts[contextId];
	}

	public ICollection GetContexts()
	{
		return m_contexts.Values;
	}

	/// <summary>
	/// The shared idle timer is started on the first call. A scheme is stored under its name, so
	/// adding a second scheme with the same name replaces the first.
	/// </summary>
	public void AddScheme(KeyboardMappingScheme Scheme, bool Save)
	{
		if(idleTimer == null)
		{
			idleTimer = new System.Threading.Timer(new TimerCallback(CommandRouter.UpdateUI), this, 250, 250);
		}
		m_cachedKeyboardMappingSchemes[Scheme.GetName()] = Scheme;
	}

	public void RemoveScheme(string key)
	{
		m_cachedKeyboardMappingSchemes.Remove(key);
	}

	public ArrayList GetSchemes()
	{
		ArrayList schemes = new ArrayList(m_cachedKeyboardMappingSchemes.Values);
		return schemes;
	}

	/// <summary>
	/// An unknown name does nothing. Otherwise every registered command has its shortcuts cleared
	/// and reloaded from the new scheme, and each shortcut is also added to the matcher. Commands
	/// registered later get no shortcuts until the next activation.
	/// </summary>
	public void ActivateScheme(string key)
	{
		KeyboardMappingScheme scheme = (KeyboardMappingScheme) m_cachedKeyboardMappingSchemes[key];
		if(scheme != null)
		{
			m_keyboardMappingScheme = scheme;

			m_keyToShortcutsMap.Clear();
			if(m_keyboardMappingScheme != null)
			{
				foreach(CommandDefinition command in m_commandInstances.Values)
				{
					command.ClearShortcuts();

					ArrayList shortcuts = m_keyboardMappingScheme.GetShortcuts(command.CommandId);
					if(shortcuts != null)
					{
						foreach(ShortcutKey shortcut in shortcuts)
						{
							command.AddShortcut(shortcut);
							m_keyToShortcutsMap.Add(command, shortcut);
						}
					}
				}
			}
		}
	}

	public void RegisterToolbarsManager(UltraToolbarsManager manager)
	{
		this.RegisterToolbarsManagerWithHandler(manager, null);
	}

	/// <summary>
	/// A manager is registered only once. Calling this again with a different handler does nothing,
	/// so SetToolbarHandler must be used to change the handler. The manager starts with an empty
	/// tool table, and thirteen toolbar events are routed to this instance.
	/// </summary>
	public void RegisterToolbarsManagerWithHandler(UltraToolbarsManager manager, CommandHandler InWhichCommandHandler)
	{
		if(m_activeToolbarManagers.Contains(manager) == false)
		{
			// Register the Toolbar's Commands.
			m_activeToolbarManagers[manager] = new Hashtable();

			// Listen to the pertinent events
			manager.AfterToolActivate += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_AfterToolActivate);
			manager.AfterToolCloseup += new Infragistics.Win.UltraWinToolbars.ToolDropdownEventHandler(this.EH_AfterToolCloseup);
			manager.AfterToolDeactivate += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_AfterToolDeactivate);
			manager.AfterToolDropdown += new Infragistics.Win.UltraWinToolbars.ToolDropdownEventHandler(this.EH_AfterToolDropdown);
			manager.BeforeToolActivate += new Infragistics.Win.UltraWinToolbars.CancelableToolEventHandler(this.EH_BeforeToolActivate);
			manager.BeforeToolDropdown += new Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventHandler(this.EH_BeforeToolDropdown);
			manager.BeforeDisplayCustomizeDialog += new Infragistics.Win.UltraWinToolbars.BeforeDisplayCustomizeDialogEventHandler(this.EH_BeforeDisplayCustomizeDialog);
			manager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.EH_ToolClick);
			manager.ToolDoubleClick += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_ToolDoubleClick);
			manager.ToolKeyDown += new Infragistics.Win.UltraWinToolbars.ToolKeyEventHandler(this.EH_ToolKeyDown);
			manager.ToolKeyPress += new Infragistics.Win.UltraWinToolbars.ToolKeyPressEventHandler(this.EH_ToolKeyPress);
			manager.ToolKeyUp += new Infragistics.Win.UltraWinToolbars.ToolKeyEventHandler(this.EH_ToolKeyUp);
			manager.ToolValueChanged += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_ToolValueChanged);				

			m_handlersForActiveToolbarManagers[manager] = InWhichCommandHandler;

			// Gives the toolbar tools an initial enabled state and shortcut text. With an empty
			// tool table nothing changes yet; tools bound later get their state on the next idle
			// refresh.
			this.SetItemStatusForToolbarManager(manager);
		}
	}		

	/// <summary>
	/// Magenta is always set as the image transparent color. The style is changed only when
	/// AllowCustomizing is true.
	/// </summary>
	public void ApplyToolbarStyle(UltraToolbarsManager manager)
	{
		manager.ImageTransparentColor = System.Drawing.Color.Magenta;

		if (this.AllowCustomizing)
		{
			manager.Style = this.DefaultStyle;
		}
	}

	public void SetToolbarHandler(UltraToolbarsManager manager, CommandHandler handler)
	{						
		m_handlersForActiveToolbarManagers[manager] = handler;						
	}

	public void SetStatusHandler(UltraToolbarsManager manager, IStatusStateManager statusStateManager)
	{						
		m_statusStateManagers[manager] = statusStateManager;						
	}

	/// <summary>
	/// Drops the manager's tool table, status manager and handler, then unhooks the same thirteen
	/// events. Removing a newly created delegate works because delegate equality compares the
	/// target and the method.
	/// </summary>
	public void UnregisterToolbarsManager(UltraToolbarsManager manager)
	{
		m_activeToolbarManagers.Remove(manager);
		m_statusStateManagers.Remove(manager);
		m_handlersForActiveToolbarManagers.Remove(manager);
		manager.AfterToolActivate -= new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_AfterToolActivate);
		manager.AfterToolCloseup -= new Infragistics.Win.UltraWinToolbars.ToolDropdownEventHandler(this.EH_AfterToolCloseup);
		manager.AfterToolDeactivate -= new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_AfterToolDeactivate);
		manager.AfterToolDropdown -= new Infragistics.Win.UltraWinToolbars.ToolDropdownEventHandler(this.EH_AfterToolDropdown);
		manager.BeforeToolActivate -= new Infragistics.Win.UltraWinToolbars.CancelableToolEventHandler(this.EH_BeforeToolActivate);
		manager.BeforeToolDropdown -= new Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventHandler(this.EH_BeforeToolDropdown);
		manager.BeforeDisplayCustomizeDialog -= new Infragistics.Win.UltraWinToolbars.BeforeDisplayCustomizeDialogEventHandler(this.EH_BeforeDisplayCustomizeDialog);
		manager.ToolClick -= new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.EH_ToolClick);
		manager.ToolDoubleClick -= new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_ToolDoubleClick);
		manager.ToolKeyDown -= new Infragistics.Win.UltraWinToolbars.ToolKeyEventHandler(this.EH_ToolKeyDown);
		manager.ToolKeyPress -= new Infragistics.Win.UltraWinToolbars.ToolKeyPressEventHandler(this.EH_ToolKeyPress);
		manager.ToolKeyUp -= new Infragistics.Win.UltraWinToolbars.ToolKeyEventHandler(this.EH_ToolKeyUp);
		manager.ToolValueChanged -= new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.EH_ToolValueChanged);
	}	

	/// <summary>
	/// Each tool for which the callback returns true is bound to the id the callback gives.
	/// RegisterTool also registers the manager when needed.
	/// </summary>
	public void VisitTools(UltraToolbarsManager manager, ToolVisitor callback)
	{
		foreach(ToolBase tool in manager.Tools)
		{
			long id;
			if(callback(tool, out id) == true)
			{
				this.RegisterTool(id, manager, tool.Key);
			}
		}
	}

	/// <summary>
	/// If the command id is unknown, nothing happens, not even manager registration. The tool is
	/// stored under its stripped key, so prefixed copies of a tool share one command. The library's
	/// own shortcut on the tool is cleared, because key handling is done by the message filter, and
	/// the command's caption is shown in the customizer.
	/// </summary>
	public void RegisterTool(long CommandId, UltraToolbarsManager InWhichToolbarsManager, string ToolKey)
	{
		CommandDefinition command = this.GetCommand(CommandId);
		string key = CommandRouter.StripPrefix(ToolKey);

		if(command != null)
		{				
			this.RegisterToolbarsManager(InWhichToolbarsManager);
			Hashtable commandsForManager = m_activeToolbarManagers[InWhichToolbarsManager] as Hashtable;
			if(commandsForManager != null)
			{					
				if(ToolKey != null && key != null)
				{
					commandsForManager[key] = command;
				}
			}
			
			ToolBase tool = InWhichToolbarsManager.Tools[ToolKey];				
			if(tool != null)
			{
				if(tool.SharedProps.Shortcut != Shortcut.None)
				{
					tool.SharedProps.Shortcut = Shortcut.None;
				}
				tool.SharedProps.CustomizerDescription = command.Caption;
			}
		}
	}

	/// <summary>
	/// Uses the same stripped key as RegisterTool, so removing one prefixed copy removes the
	/// binding shared by all copies.
	/// </summary>
	public void UnregisterTool(UltraToolbarsManager manager, string toolKey)
	{
		string key = CommandRouter.StripPrefix(toolKey);
		Hashtable commandsForManager = m_activeToolbarManagers[manager] as Hashtable;
		if(commandsForManager != null)
		{
			commandsForManager.Remove(key);
		}
	}

	/// <summary>
	/// If a context is current, it is added to the new command's scopes. A context is current only
	/// while the stack is non-empty and CommandsEnabled is true.
	/// </summary>
	public void RegisterCommand(CommandDefinition cmd)
	{
		m_commandInstances[cmd.CommandId] = cmd;
		if(this.CurrentContext != null)
		{
			cmd.AddScope(this.CurrentContext);
		}
	}

	public void AddCommand(string name, long id, string description)
	{
		CommandDefinition cmd = new CommandDefinition(name, id, description);
		this.RegisterCommand(cmd);
	}

	/// <summary>
	/// The shortcut is added to the active scheme under ActiveContext, which may be null. It is not
	/// matched until ActivateScheme or ReloadSchemes runs again.
	/// </summary>
	public void AddCommandWithKey(string name, long id, string description, Keys keyCode)
	{
		CommandDefinition cmd = new CommandDefinition(name, id, description);
		this.RegisterCommand(cmd);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(keyCode, Keys.None, this.ActiveContext));
	}

	public void AddCommandWithKeyChord(string name, long id, string description, Keys firstChord, Keys secondChord)
	{
		CommandDefinition cmd = new CommandDefinition(name, id, description);
		this.RegisterCommand(cmd);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(firstChord, secondChord, this.ActiveContext));
	}

	/// <summary>
	/// If the context id is unknown, the shortcut is stored with a null context.
	/// </summary>
	public void AddCommandWithContext(string name, long id, string description, Keys firstChord, long contextId)
	{
		CommandDefinition cmd = new CommandDefinition(name, id, description);
		this.RegisterCommand(cmd);
		ActionNode context = this.GetContext(contextId);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(firstChord, Keys.None, context));
	}

	public void AddCommandWithKeyContext(string name, long id, string description, Keys firstChord, Keys secondChord, long contextId)
	{
		CommandDefinition cmd = new CommandDefinition(name, id, description);
		this.RegisterCommand(cmd);
		ActionNode context = this.GetContext(contextId);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(firstChord, secondChord, context));
	}

	/// <summary>
	/// Once set, the command's tool events are forwarded by the EH_* handlers as NotifyEvent calls.
	/// </summary>
	public void SetCommandActive(long id)
	{
		m_activeCommands[id] = true;
	}

	public void ClearCommandActive(long id)
	{
		m_activeCommands.Remove(id);
	}

	public bool IsCommandActive(long id)
	{
		return m_activeCommands.ContainsKey(id);
	}

	public CommandDefinition GetCommand(long id)
	{
		return (CommandDefinition) m_commandInstances[id];
	}

	public ICollection GetCommands()
	{
		return m_commandInstances.Values;
	}		

	/// <summary>
	/// Stores the text in Category. UpdateKeyboardBindingForTool shows Category as the tool's
	/// description when the command has no shortcut. An unknown id is ignored.
	/// </summary>
	public void SetCommandArgument(long id, string text)
	{
		CommandDefinition command = this.GetCommand(id);
		if(command != null)
		{
			command.Category = text;
		}
	}

	/// <summary>
	/// The id must be registered, because the result of GetCommand is used without a check.
	/// </summary>
	public void BindCommandContext(long id, long contextId)
	{
		CommandDefinition command = this.GetCommand(id);
		ActionNode context = this.GetContext(contextId);
		command.AddScope(context);
	}

	/// <summary>
	/// Adds the current context to the command's scopes, if there is one. The id must be
	/// registered, as in BindCommandContext.
	/// </summary>
	public void RefreshCommandContext(long id)
	{
		CommandDefinition command = this.GetCommand(id);
		ActionNode context = this.CurrentContext;
		if(context != null)
		{
			command.AddScope(context);
		}
	}

	/// <summary>
	/// Like AddCommandWithKey, this only changes the active scheme. The matcher learns of the
	/// binding on the next activation.
	/// </summary>
	public void BindKey(long id, Keys keyCode)
	{
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(keyCode, Keys.None, this.ActiveContext));
	}

	public void BindKeyChord(long id, Keys Chord1, Keys Chord2)
	{
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(Chord1, Chord2, this.ActiveContext));
	}

	public void BindKeyContext(long id, Keys Chord, long contextId)
	{
		ActionNode context = this.GetContext(contextId);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(Chord, Keys.None, context));
	}

	public void BindKeyChordContext(long id, Keys firstChord, Keys secondChord, long contextId)
	{
		ActionNode context = this.GetContext(contextId);
		m_keyboardMappingScheme.AddShortcut(id, new ShortcutKey(firstChord, secondChord, context));
	}

	/// <summary>
	/// When UpdateUI is true and a handler answers the UpdateUI call with a disabled state, the
	/// method returns false. In every other case it routes Execute and returns whether a handler
	/// took it, so a true result means the command was run.
	/// </summary>
	public bool CheckCommandEnabled(long CommandId, CommandHandler commandHandler, bool UpdateUI)
	{
		CommandDefinition cmd = this.GetCommand(CommandId);
		if(cmd != null)
		{
			// Get UpdateUI disposition if required				
			if(UpdateUI == true)
			{
				ToolState info = new ToolState();
				if(this.RouteUpdateUI(cmd, info, commandHandler) == true)
				{
					if(info.IsEnabled == false)
					{
						return false;
					}
				}
			}		

			// Otherwise, route command.
			return this.RouteExecute(cmd, null, commandHandler);
		}
		return false;
	}

	/// <summary>
	/// A null handler is replaced by the nearest CommandHandler form in the active form's owner
	/// chain. If no handler claims the call, the ErrorPolicy instance is tried. Exceptions go to
	/// Application.OnThreadException and give false.
	/// </summary>
	public bool RouteCanExecute(CommandDefinition InstantiatedCommand, object userState, CommandHandler commandHandler)
	{
		if(commandHandler == null)
		{
			commandHandler= this.GetTargetForCommandRouting();
		}

		try
		{
			bool routed = false;
			if(commandHandler != null)
			{
				routed = commandHandler.RouteCommand(InstantiatedCommand, CommandHandleCode.CanExecute, userState);
			}
			if(routed == false && ErrorPolicy.GetInstance()!= null)
			{
				routed = ErrorPolicy.GetInstance().RouteCommand(InstantiatedCommand, CommandHandleCode.CanExecute, userState);
			}
			return routed;
		}
		catch (Exception exc)
		{
			System.Windows.Forms.Application.OnThreadException(exc);
		}			
		return false;			
	}

	/// <summary>
	/// Uses the same handler lookup and fallback as RouteCanExecute. An exception is reported
	/// through Application.OnThreadException and counted as routed.
	/// </summary>
	public bool RouteExecute(CommandDefinition InstantiatedCommand, object userState, CommandHandler commandHandler)
	{
		if(commandHandler == null)
		{
			commandHandler = this.GetTargetForCommandRouting();
		}

		try
		{
			bool routed = false;
			if(commandHandler != null)
			{
				routed = commandHandler.RouteCommand(InstantiatedCommand, CommandHandleCode.Execute, userState);
			}
			if(routed == false && ErrorPolicy.GetInstance()!= null)
			{
				routed = ErrorPolicy.GetInstance().RouteCommand(InstantiatedCommand, CommandHandleCode.Execute, userState);
			}
			return routed;			
		}
		catch (Exception exc)
		{
			System.Windows.Forms.Application.OnThreadException(exc);
		}
		return true;
	}

	// This method routes the command so update UI can work well with Toolbars and edit views.
	public bool RouteUpdateUI(CommandDefinition InstantiatedCommand, object currentStatus, CommandHandler commandHandler)
	{
		// If no handler is targeted then get the default for the instance.
		if(commandHandler == null)
		{
			commandHandler= this.GetTargetForCommandRouting();
		}
		bool routed = false;			
		// The flags are saved and then set, so clicks and notifications raised while a handler
		// updates state are ignored. The finally block restores the saved values, which lets
		// nested refreshes unwind correctly.
		bool oldUIUpdateBit = m_uiUpdateBit;
		bool oldUpdatingUI = m_updatingUI;			
		
		m_uiUpdateBit = true;
		m_updatingUI = true;

		try
		{
			if(commandHandler != null)
			{					
				routed = commandHandler.RouteCommand(InstantiatedCommand, CommandHandleCode.UpdateUI, currentStatus);
			}
			if(routed == false && ErrorPolicy.GetInstance()!= null)
			{
				routed = ErrorPolicy.GetInstance().RouteCommand(InstantiatedCommand, CommandHandleCode.UpdateUI, currentStatus);
			}
		}			
		catch (Exception exc)
		{
			System.Windows.Forms.Application.OnThreadException(exc);
			// An exception counts as routed, so callers such as SetStatusForTool skip their
			// CanExecute fallback for this command.
			routed = true;
		}					
		finally
		{
			m_uiUpdateBit = oldUIUpdateBit;
			m_updatingUI = oldUpdatingUI;
		}
		return routed;			
	}

	// user state refers to particular state info about a specific event.
	public bool RouteNotifyEvent(CommandDefinition InstantiatedCommand, CommandEvent commandEventArgs, CommandHandler commandHandler, object userState)
	{		
		// Not allowed to post new events from command notifications.
		if(m_updatingUI == true)
		{
			return false;
		}
		
		// If not specified then get the currently targeted command handler.
		if(commandHandler == null)
		{
			commandHandler= this.GetTargetForCommandRouting();
		}

		bool eventRouted = false;
		bool oldUpdatingUI = m_updatingUI;					

		m_updatingUI = true;
		// The tool or other source is stored on the event as its Target before the handler sees
		// it. The event object itself is what the handler receives as state.
		commandEventArgs.Target = userState;
		try
		{
			if(commandHandler != null)
			{
				eventRouted = commandHandler.RouteCommand(InstantiatedCommand, CommandHandleCode.NotifyEvent, commandEventArgs);
			}
			if(eventRouted == false && ErrorPolicy.GetInstance() != null)
			{
				eventRouted = ErrorPolicy.GetInstance().RouteCommand(InstantiatedCommand, CommandHandleCode.NotifyEvent, commandEventArgs);
			}
		}
		catch(Exception exc) 
		{
			System.Windows.Forms.Application.OnThreadException(exc);
			eventRouted = true;
		}
		finally 
		{
			m_updatingUI = oldUpdatingUI;
		}

		return eventRouted;
	}
	
	/// <summary>
	/// Re-activating the current scheme rebuilds every command's shortcuts and the matcher. The
	/// base scheme is then made to list every registered command.
	/// </summary>
	public void ReloadSchemes(bool save)
	{			
		this.ActivateScheme(m_keyboardMappingScheme.GetName());

		KeyboardMappingScheme baseScheme = this.BaseScheme;
		if(baseScheme != null)
		{
			foreach(long key in m_commandInstances.Keys)
			{
				baseScheme.EnsureCommand(key);
			}
		}
								
		ApplicationHost.a(System.Reflection.Assembly.GetExecutingAssembly());

		if(save == true)
		{
			ApplicationHost.cow();
		}
	}

	/// <summary>
	/// The arguments stay in the shared static field until a later call replaces them. If the
	/// context id is unknown, nothing is pushed.
	/// </summary>
	public void ExecuteWithArguments(long contextId, string[] arguments)
	{
		commandArguments = arguments;
		this.PushContext(contextId);
	}

	public void PushContext(long contextId)
	{
		ActionNode context = this.GetContext(contextId);
		if(context != null)
		{
			m_contextStack.Push(context);
		}
	}

	/// <summary>
	/// This must pair with a push that succeeded. Stack.Pop on an empty stack throws
	/// InvalidOperationException, and PushContext skips unknown ids.
	/// </summary>
	public void PopContext()
	{
		m_contextStack.Pop();
		if(commandArguments != null)
		{
			lastCommandArguments = commandArguments;
		}
	}

	/// <summary>
	/// Writes the active scheme's name, or null, and then a list of the custom schemes only. The
	/// non-custom initial scheme is rebuilt by the constructor and is never saved. Any failure is
	/// reported and an empty array is returned.
	/// </summary>
	public byte[] Serialize()
	{
		MemoryStream stream = new MemoryStream();
		BinaryStoreWriter writer = new BinaryStoreWriter(m_schemeStreamId, 0);
		byte[] result;
		try
		{
			IStreamSerializer serializer = writer.SaveBinary(stream);
			serializer.Save(stream, m_keyboardMappingScheme != null ? m_keyboardMappingScheme.GetName() : null);
			ArrayList schemes = new ArrayList();
			foreach(KeyboardMappingScheme scheme in m_cachedKeyboardMappingSchemes.Values)
			{
				if(scheme.IsCustom())
				{
					schemes.Add(scheme);
				}
			}
			serializer.Save(stream, schemes);
			stream.Close();
			// MemoryStream.ToArray still works after the stream is closed.
			result = stream.ToArray();
		}
		catch(Exception exc)
		{
			ErrorPolicy.GetInstance().ReportError(exc, false);
			result = new byte[0];
		}
		return result;
	}

	/// <summary>
	/// Reads in the same order that Serialize writes. Each loaded scheme takes the base scheme and
	/// replaces any cached scheme with the same name, and the saved active scheme is then
	/// activated. A failure part way through is ignored, and schemes added before it remain.
	/// </summary>
	public void Deserialize(byte[] data)
	{
		MemoryStream stream = new MemoryStream(data);
		BinaryStoreWriter reader = new BinaryStoreWriter();
		try
		{
			IStreamSerializer serializer = reader.LoadBinary(stream);
			string activeScheme = (string) serializer.Load(stream);
			ArrayList schemes = (ArrayList) serializer.Load(stream);
			foreach(KeyboardMappingScheme scheme in schemes)
			{
				if(this.BaseScheme != null)
				{
					scheme.SetBaseScheme(this.BaseScheme);
				}
				this.AddScheme(scheme, true);
			}
			if(activeScheme != null)
			{
				this.ActivateScheme(activeScheme);
			}
		}
		catch(Exception)
		{
		}
	}

	/// <summary>
	/// Suspends the message filter while the modal dialog is open and restores the previous value
	/// even if the dialog throws.
	/// </summary>
	public void ShowCustomizeDialog()
	{
		bool suspended = this.Suspended;
		this.Suspended = true;
		try
		{
			this.DisplayConfigurationDialog();
		}
		finally
		{
			this.Suspended = suspended;
		}
	}

	/// <summary>
	/// The first matching tool type decides what is returned as argument and value. For a tool type
	/// not listed, the value is the tool itself and the argument stays null.
	/// </summary>
	public void GetToolValue(ToolBase tool, out string argument, out object value)
	{
		argument = null;
		value = null;
		if(tool is ComboBoxTool)
		{
			ComboBoxTool combo = (ComboBoxTool) tool;
			argument = combo.Text;
			if(combo.SelectedItem is ValueListItem)
			{
				value = ((ValueListItem) combo.SelectedItem).DataValue;
			}
		}
		else if(tool is PopupColorPickerTool)
		{
			value = ((PopupColorPickerTool) tool).SelectedColor;
		}
		else if(tool is StateButtonTool)
		{
			StateButtonTool stateButton = (StateButtonTool) tool;
			argument = stateButton.CaptionResolved;
			value = stateButton.Checked;
		}
		else if(tool is TextBoxTool)
		{
			TextBoxTool textBox = (TextBoxTool) tool;
			argument = textBox.Text;
			value = textBox.Tag;
		}
		else if(tool is ListTool)
		{
			ListTool list = (ListTool) tool;
			if(list.SelectedItem != null)
			{
				argument = list.SelectedItem.Key;
				value = list.SelectedItem.Tag;
			}
		}
		else if(tool is ButtonTool)
		{
			ButtonTool button = (ButtonTool) tool;
			argument = button.CaptionResolved;
			value = button.Tag;
		}
		else
		{
			value = tool;
		}
	}

	/// <summary>
	/// The pattern is compiled once and applied to every context and every command. An invalid
	/// pattern throws from the Regex constructor before anything is changed.
	/// </summary>
	public void ReplaceCaptionText(string pattern, string replacement)
	{
		Regex regex = new Regex(pattern);
		foreach(ActionNode context in m_contexts.Values)
		{
			context.ReplaceText(regex, replacement);
		}
		foreach(CommandDefinition command in m_commandInstances.Values)
		{
			command.ReplaceText(regex, replacement);
		}
	}

	/// <summary>
	/// The second search starts at an offset equal to the separator's length, so the method is
	/// aimed at keys that begin with the separator. For such a key, sep+prefix+sep+name gives name.
	/// A key without the separator, or whose second separator is at its end, is returned unchanged.
	/// A key with its first separator further in returns the text after the first separator found
	/// from that offset.
	/// </summary>
	public static string StripPrefix(string key)
	{
		int first = key.IndexOf(StringTable.a("\u0005\u0005"), 0);
		int separatorLength = StringTable.a("\u0005\u0005").Length;
		if(first >= 0 && key.Length > separatorLength)
		{
			int second = key.IndexOf(StringTable.a("\u0005\u0005"), separatorLength);
			if(second > 0 && key.Length - (second + separatorLength) > 0)
			{
				return key.Substring(second + separatorLength, key.Length - second - separatorLength);
			}
		}
		return key;
	}

	/// <summary>
	/// Changes every tool whose key is exactly the given key or ends with the separator plus that
	/// key, which covers prefixed copies of a tool. It also hides them from the customizer.
	/// Exceptions are swallowed.
	/// </summary>
	public static void SetToolVisibility(UltraToolbarsManager manager, string key, bool visible)
	{
		try
		{
			string suffix = StringTable.a("\u0005\u0005") + key;
			foreach(ToolBase tool in manager.Tools)
			{
				if(tool != null)
				{
					if(tool.Key.Equals(key) || tool.Key.EndsWith(suffix))
					{
						tool.SharedProps.Visible = visible;
						tool.SharedProps.ShowInCustomizer = visible;
					}
				}
			}
		}
		catch(Exception)
		{
		}
	}

	/// <summary>
	/// Uses the same key matching as SetToolVisibility but lets exceptions through. State buttons
	/// are switched to checkmark display and color pickers get a replaceable color.
	/// </summary>
	public static void SetToolImage(UltraToolbarsManager manager, string key, Image image)
	{
		string suffix = StringTable.a("\u0005\u0005") + key;
		foreach(ToolBase tool in manager.Tools)
		{
			if(tool != null)
			{
				if(tool.Key.Equals(key) || tool.Key.EndsWith(suffix))
				{
					tool.SharedProps.AppearancesSmall.Appearance.Image = image;
					if(tool is StateButtonTool)
					{
						((StateButtonTool) tool).MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
					}
					else if(tool is PopupColorPickerTool)
					{
						((PopupColorPickerTool) tool).ReplaceableColor = System.Drawing.Color.Blue;
					}
				}
			}
		}
	}

	/// <summary>
	/// Prefers the handler registered for the manager. Without one, it uses the active form chain,
	/// as the Route* methods do.
	/// </summary>
	CommandHandler RetrieveToolbarManagerClient(UltraToolbarsManager manager) 
	{
		CommandHandler client= null;
		if(manager != null)
		{
			client = (CommandHandler) m_handlersForActiveToolbarManagers[manager];
		}
		if(client == null)
		{
			client = this.GetTargetForCommandRouting();
		}
		return client;				
	}

	// Utility routine
	private Form GetFormType(Type formType)
	{
		Form form = Form.ActiveForm;
		if(form == null)
		{
			return null;
		}

		if(formType.IsInstanceOfType(form) == true)
		{
			return form;
		}

		form = form.Owner;
		while(form != null)
		{				
			 if(formType.IsInstanceOfType(form) == true)
			 {
				 return form;
			 }
			 form = form.Owner;
		}				
		return null;
	}

	private CommandHandler GetTargetForCommandRouting()
	{
		return ((object) this.GetFormType(typeof(CommandHandler))) as CommandHandler;
	}

	private IStatusStateManager ResolveStatusStateManager()
	{
		return ((object) this.GetFormType(typeof(IStatusStateManager))) as IStatusStateManager;
	}

	private ChordNotifier ResolveChordNotifier()
	{
		return ((object) this.GetFormType(typeof(ChordNotifier))) as ChordNotifier;
	}

	/// <summary>
	/// Returns null for tools whose manager was never registered.
	/// </summary>
	private CommandDefinition GetCommandFromTool(Infragistics.Win.UltraWinToolbars.ToolBase Tool)
	{
		UltraToolbarsManager manager = Tool.ToolbarsManager;
		if(manager != null)
		{
			Hashtable commands = (Hashtable) m_activeToolbarManagers[manager];
			if(commands != null)
			{
				return this.GetCommandFromTool(Tool, manager, commands);
			}
		}
		return null;
	}

	/// <summary>
	/// If the manager's own table has no entry for the tool, the table of its active MDI child
	/// manager is tried. This lets parent toolbar tools reach commands registered on the child.
	/// </summary>
	private CommandDefinition GetCommandFromTool(Infragistics.Win.UltraWinToolbars.ToolBase Tool, UltraToolbarsManager InToolbarsManager, Hashtable CommandsForManager)
	{
		string keyForTool = CommandRouter.StripPrefix(Tool.Key);
		CommandDefinition cmd = (CommandDefinition) CommandsForManager[keyForTool];
		if(cmd == null && InToolbarsManager.ActiveMdiChildManager != null)
		{
			Hashtable commands = (Hashtable) m_activeToolbarManagers[InToolbarsManager.ActiveMdiChildManager];
			if(commands != null)
			{
				cmd = (CommandDefinition) commands[keyForTool];
			}
		}
		return cmd;
	}

	/// <summary>
	/// Falls back to the status manager registered for the MDI parent manager.
	/// </summary>
	private IStatusStateManager GetHandlerForToolbarManager(Infragistics.Win.UltraWinToolbars.ToolBase Tool)
	{
		IStatusStateManager handler = (IStatusStateManager) m_statusStateManagers[Tool.ToolbarsManager];
		if(handler == null && Tool.ToolbarsManager.MdiParentManager != null)
		{
			handler = (IStatusStateManager) m_statusStateManagers[Tool.ToolbarsManager.MdiParentManager];				
		}
		return handler;
	}

	/// <summary>
	/// The status manager is taken from the active form chain first and then from the manager
	/// mapping. Status is saved before the command's shortcut text is shown, and
	/// EH_AfterToolDeactivate restores it. A tool on a toolbar has its state refreshed, and a
	/// listening command is also notified.
	/// </summary>
	void EH_AfterToolActivate(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
	{
		IStatusStateManager handler = null;
		ActionNode context = null;
		handler = this.ResolveStatusStateManager();
		if(handler == null)
		{
			handler = this.GetHandlerForToolbarManager(e.Tool);
		}
		CommandDefinition instance = this.GetCommandFromTool(e.Tool);
		if(handler != null)
		{
			context = this.GetCurrentCommandContext();
			handler.SaveStatusState();
			if(instance != null)
			{
				handler.CurrentCommandStatusInformation(instance.BuildShortcutText(context), instance, context);
			}
		}
		if(instance != null)
		{
			bool isListening = IsCommandActive(instance.CommandId);
			bool isLinked = (e.Tool.OwningToolbar != null);

			if(isListening == true|| isLinked == true)
			{
				CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
				if(isLinked == true)
				{
					this.SetStatusForTool(instance, e.Tool, target);
				}
				if(isListening == true)
				{
					this.RouteNotifyEvent(instance, new CommandEvent(instance, CommandEventCode.AfterToolActivate), target, e.Tool);
				}
			}
		}
	}

	void EH_AfterToolCloseup(object sender, Infragistics.Win.UltraWinToolbars.ToolDropdownEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.AfterToolCloseup), target, e.Tool);
		}
	}

	void EH_AfterToolDeactivate(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
	{
		IStatusStateManager handler = null;
		handler = this.ResolveStatusStateManager();
		if(handler == null)
		{
			handler = this.GetHandlerForToolbarManager(e.Tool);
		}
		if(handler != null)
		{
			handler.RestoreStatusState();
		}
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.AfterToolDeactivate), target, e.Tool);
		}
	}

	void EH_AfterToolDropdown(object sender, Infragistics.Win.UltraWinToolbars.ToolDropdownEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.AfterToolDropdown), target, e.Tool);
		}
	}

	/// <summary>
	/// Looks for two controls on the customizer form by names from StringTable: one that marks an
	/// already inserted replacement, and the button it replaces. The existing button must be
	/// present. It is always hidden and disabled, and a copy with the same layout and text is added
	/// only once per form. The copy's click opens the keyboard mapping dialog.
	/// </summary>
	void EH_BeforeDisplayCustomizeDialog(object sender, Infragistics.Win.UltraWinToolbars.BeforeDisplayCustomizeDialogEventArgs e)
	{
		bool DoneButtonFound = false;
		Button DoneButton = null;

		foreach(Control c in e.CustomizerForm.Controls)
		{
			if(c.Name == StringTable.a("\u001F<<?\"3)\u0011?#85;(>\u0018/..54"))
			{
				DoneButtonFound = true;
			}
			else if(c.Name == StringTable.a("97>\u0011?#85;(>"))
			{
				DoneButton = (Button) c;
			}
		}
	
		DoneButton.Visible = false;
		DoneButton.Enabled = false;

		if(DoneButtonFound == false)
		{
			Button b = new Button();
			b.Name = StringTable.a("\u001F<<?\"3)\u0011?#85;(>\u0018/..54");
			b.Anchor = DoneButton.Anchor;
			b.Location = DoneButton.Location;
			b.Size = DoneButton.Size;
			b.TabIndex = DoneButton.TabIndex;
			b.Text = DoneButton.Text;
			b.FlatStyle = DoneButton.FlatStyle;
			b.Click += new System.EventHandler(this.EH_DoneButtonClick);
			e.CustomizerForm.Controls.Add(b);
		}
	}

	/// <summary>
	/// Setting e.Cancel from Consumed lets a listening handler block the tool from activating.
	/// </summary>
	void EH_BeforeToolActivate(object sender, Infragistics.Win.UltraWinToolbars.CancelableToolEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			CommandEvent ea = new CommandEvent(cmd, CommandEventCode.AfterToolDropdown);
			this.RouteNotifyEvent(cmd, ea, target, e.Tool);
			e.Cancel = ea.Consumed;
		}
	}

	/// <summary>
	/// Only m_uiUpdateBit is raised here, not m_updatingUI, so the notification sent at the end can
	/// still go out. The finally block restores the flag.
	/// </summary>
	void EH_BeforeToolDropdown(object sender, Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs e)
	{
		UltraToolbarsManager currentManager = e.Tool.ToolbarsManager;

		// disable update ui processing because a whole set of commands is being enabled simultaneously.
		bool storedUpdateBit = m_uiUpdateBit;
		m_uiUpdateBit = true;			

		CommandHandler defaultHandler = RetrieveToolbarManagerClient(currentManager);
		try
		{
			if(currentManager != null)
			{
				Hashtable commandsForManager = m_activeToolbarManagers[currentManager] as Hashtable;
				if(commandsForManager != null)
				{
					CommandDefinition childCommand;
					if(e.Tool is PopupMenuTool)
					{					
						PopupMenuTool currentTool = e.Tool as PopupMenuTool;

						if (currentTool != null)
						{							
							// Shortcut text is refreshed through all nested popups, but enabled
							// state below is computed only for the menu's direct children.
							this.UpdateToolsFromCommand(currentTool, currentManager, commandsForManager);
			
							foreach(ToolBase tool in currentTool.Tools)
							{
								childCommand = this.GetCommandFromTool(tool, currentManager, commandsForManager);
								if(childCommand != null)
								{
									ToolState status = this.CreatePopupMenuStatus(currentTool, tool);										
									bool stateApplied = RouteUpdateUI(childCommand, status, defaultHandler);										
									// If no handler answers UpdateUI, CanExecute decides the
									// state. An unclaimed CanExecute leaves the item disabled and
									// unchecked.
									if(stateApplied == false)
									{
										if(RouteCanExecute(childCommand, null, defaultHandler) == false)
										{
											status.Enabled = false;
											status.Checked = false;
										}
										else
										{
											// Handle enabling of children items.
											status.Enabled = true;
										}
									}
									status.ApplyChanges();
								}
							}
						}
					}
					else
					{	
						childCommand = this.GetCommandFromTool(e.Tool, currentManager, commandsForManager);
						if(childCommand != null)
						{
							this.UpdateToolStatus(e.Tool, childCommand);
							ToolState status = this.CreateToolBinding(e.Tool);
							RouteUpdateUI(childCommand, status, defaultHandler);	
							status.ApplyChanges();
						}
					}						

					childCommand  = this.GetCommandFromTool(e.Tool, currentManager, commandsForManager);
					if(childCommand!= null)
					{
						if(IsCommandActive(childCommand.CommandId) == true)
						{
							CommandEvent ea = new CommandEvent(childCommand, CommandEventCode.BeforeToolDropdown);
							this.RouteNotifyEvent(childCommand, ea, defaultHandler, e.Tool);
							// A listening handler that marks the event consumed cancels the
							// dropdown.
							e.Cancel = ea.Consumed;
						}
					}
				}
			}
		}
		finally
		{
			m_uiUpdateBit = storedUpdateBit;
		}
	}

	void EH_ToolClick(object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
	{
		CommandHandler commandHandler;

		// Clicks that arrive while a status refresh holds this flag are not executed.
		if(m_uiUpdateBit == true)
		{
			return;
		}
		UltraToolbarsManager currentManager = e.Tool.ToolbarsManager;
		if(currentManager != null)
		{
			Hashtable commandsForManager = m_activeToolbarManagers[currentManager] as Hashtable;
			if(commandsForManager != null)
			{
				CommandDefinition childCommand = this.GetCommandFromTool(e.Tool, currentManager, commandsForManager);

				if(childCommand != null)
				{
					commandHandler = RetrieveToolbarManagerClient(currentManager);
					// The click event arguments are passed as userState. Execute is routed first,
					// and then a listening command is also notified.
					this.RouteExecute(childCommand, e, commandHandler);

					if(IsCommandActive(childCommand.CommandId) == true)
					{						
						this.RouteNotifyEvent(childCommand, new CommandEvent(childCommand, CommandEventCode.Click), commandHandler, e.Tool);
					}
				}
			}
		}
	}

	void EH_ToolDoubleClick(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.DoubleClick), target, e.Tool);
		}
	}

	void EH_ToolKeyDown(object sender, Infragistics.Win.UltraWinToolbars.ToolKeyEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.KeyDown, e), target, e.Tool);
		}
	}

	void EH_ToolKeyPress(object sender, Infragistics.Win.UltraWinToolbars.ToolKeyPressEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.KeyPress, e), target, e.Tool);
		}
	}

	void EH_ToolKeyUp(object sender, Infragistics.Win.UltraWinToolbars.ToolKeyEventArgs e)
	{
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);
			this.RouteNotifyEvent(cmd, new CommandEvent(cmd, CommandEventCode.KeyUp, e), target, e.Tool);
		}
	}

	void EH_ToolValueChanged(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
	{						
		CommandDefinition cmd = this.GetCommandFromTool(e.Tool);
		if(cmd != null && IsCommandActive(cmd.CommandId) == true)
		{
			CommandHandler target = RetrieveToolbarManagerClient(e.Tool.ToolbarsManager);

			string strArgument;
			object obj;
			// The tool's text and value are pulled out by type through GetToolValue and carried on
			// the event.
			this.GetToolValue(e.Tool, out strArgument, out obj);
			CommandEvent ea = new CommandEvent(cmd, CommandEventCode.ValueChanged, strArgument, obj);

			this.RouteNotifyEvent(cmd, ea, target, e.Tool);
		}
	}

	/// <summary>
	/// Only visible toolbars and their visible top-level tools are refreshed; menu items are
	/// refreshed when their menu drops down. The active tool's shortcut text is updated, but its
	/// enabled state is left alone.
	/// </summary>
	void SetItemStatusForToolbarManager(UltraToolbarsManager manager)
	{
		Hashtable commands = (Hashtable) m_activeToolbarManagers[manager];
		if(commands == null)
		{
			return;
		}			

		CommandHandler defaultHandler = RetrieveToolbarManagerClient(manager);
		bool oldUIBit = m_uiUpdateBit;
		bool oldUICommandProcessing = m_updatingUI;
		m_uiUpdateBit = true;
		m_updatingUI = true;

		try
		{				
			foreach(UltraToolbar tb in manager.Toolbars)
			{
				if(tb.VisibleResolved == true)
				{
					foreach(ToolBase tool in tb.Tools)
					{
						if(tool.VisibleResolved == true)
						{										
							CommandDefinition cmd = this.GetCommandFromTool(tool, manager, commands);
							if(cmd != null)
							{																
								this.UpdateToolStatus(tool, cmd);
								if(tool.IsActiveTool == false)
								{
									SetStatusForTool(cmd, tool, defaultHandler);
								}
							}									
						}
					}
				}
			}
		}
		finally
		{
			m_uiUpdateBit = oldUIBit;
			m_updatingUI = oldUICommandProcessing;
		}			
	}

	/// <summary>
	/// The state comes from UpdateUI when a handler claims it. Otherwise CanExecute decides:
	/// unclaimed means disabled and unchecked, and claimed means enabled. Example: a form that
	/// handles CanExecute but not UpdateUI leaves the tool enabled with its checked state
	/// unchanged.
	/// </summary>
	private void SetStatusForTool(CommandDefinition cmd, ToolBase tool, CommandHandler defaultHandler)
	{
		bool oldUIBit = m_uiUpdateBit;
		bool oldUICommandProcessing= m_updatingUI;
		m_uiUpdateBit = true;
		m_updatingUI = true;
		try
		{
			ToolState status= CreateToolBinding(tool);
			bool stateApplied = RouteUpdateUI(cmd, status, defaultHandler);
			if(stateApplied == false)
			{
				if(RouteCanExecute(cmd, null, defaultHandler) == false)
				{
					status.Enabled = false;
					status.Checked = false;
				}
				else
				{
					status.Enabled = true;
				}
			}
			status.ApplyChanges();
		}
		finally
		{
			m_uiUpdateBit = oldUIBit;
			m_updatingUI = oldUICommandProcessing;
		}			
	}

	/// <summary>
	/// Reports the failed chord as the first key followed by Escape and clears all chord state. It
	/// does nothing when no chord is pending.
	/// </summary>
	private void AbortProcessingCommandChord()
	{
		if(m_bProcessingChord == true)
		{
			ChordState.Reset();
			ActionNode currentContext = this.GetCurrentCommandContext();
			ChordNotifier notifier = this.ResolveChordNotifier();
			if(notifier != null)
			{
				notifier.NotifyChordNotFound(StringHelper.GetKeyDisplayString(m_firstChord), StringHelper.GetKeyDisplayString(Keys.Escape), m_firstChord, Keys.Escape);
			}
			m_bProcessingChord= false;
			m_savedChordMatches.Clear();
			m_firstChord = Keys.None;
		}
	}

	// Find any commands in the keyboard mapping table that match the key (down or shortcut) that is passed.
	// The second arg is for chord matches.
	private bool ProcessCommandShortcut(int keycodeunsigned, System.Windows.Forms.Keys key)
	{
		ActionNode currentContext = this.GetCurrentCommandContext();
		ChordNotifier notifier = this.ResolveChordNotifier();

		ArrayList cmdMapList = null;
		bool com = true;
		// otherwise react to keypress.
		if(m_bProcessingChord == false)
		{
			// On a first key, all shortcuts for this key and modifiers in the current context are
			// looked up.
			cmdMapList = m_keyToShortcutsMap.FindMatches(keycodeunsigned, key, currentContext);
		}
		else 
		{
			// this is more of a side effect than anything. This happens because an listening window might
			// have a different value for command context and thus might not be listening for a chord completion.
			cmdMapList = this.GetMatchingShortcutsFromSavedChordMatches(keycodeunsigned, key);
			// On the second key, only the saved two-key shortcuts are tried. Chord state is
			// cleared whether or not one matches, and the notifier hears the outcome.
			if(cmdMapList == null || cmdMapList.Count == 0)
			{
				ChordState.Reset();
				if(notifier != null)
				{
					// The second key is reported as key code plus modifiers. Example: C with Ctrl
					// held combines the C code with Keys.Control.
					Keys secondChord = (Keys) (keycodeunsigned | (int) key);
					notifier.NotifyChordNotFound(StringHelper.GetKeyDisplayString(m_firstChord), StringHelper.GetKeyDisplayString(secondChord), m_firstChord, secondChord);						
				}
			}
			else if(notifier != null)
			{
				notifier.NotifyChordCompleted();
			}
			m_bProcessingChord = false;
			m_savedChordMatches.Clear();
			com = false;
		}
		
		if(cmdMapList== null || cmdMapList.Count== 0)					
		{							
			return false;
		}

		// Loop through all of the shortcuts that match the current key.
		// If the key is processable then instantiate the associated command.
		// if key is a member of a chord then store for later.			
		bool chordFound = false;

		// List order matters. The first single-key match with a known command is executed, if
		// UpdateUI leaves it enabled, and ends the loop. Once a two-key match has been saved,
		// later single-key matches are skipped but later two-key matches are still saved. On a
		// second key, the variable com is false, so the first completed chord with a command runs.
		foreach(ShortcutKey match in cmdMapList)
		{
			if(com == true && match.HasSecondary == true)
			{
				m_savedChordMatches.Add(match);
				chordFound = true;
			}
			if(chordFound == false)
			{
				CommandDefinition foundCmd = m_keyToShortcutsMap.GetCommand(match);
				if(foundCmd != null)
				{
					// Determine enabled or disabled
					ToolState status = new ToolState();
					RouteUpdateUI(foundCmd, status, null); // use default target.
											
					if(status.Enabled == false)
					{
						break;
					}						
					this.RouteExecute(foundCmd, match, null);
					break;
				}
			}
		}
		
		// Enters the pending-chord state and remembers the first key, with its modifiers, for
		// display and for the later not-found message.
		if(chordFound == true)
		{
			m_bProcessingChord = true;
			m_firstChord = (Keys) (keycodeunsigned | (int) key);				

			// Command chord maybe completed by another object
			if(notifier != null)
			{
				notifier.NotifyWaitingForChordCompletion(StringHelper.GetKeyDisplayString(m_firstChord), m_firstChord);
			}
		}
		
		// may have kicked off processing a command.
		return true;
	}

	/// <summary>
	/// Returns an empty list, never null, when no saved chord accepts this key.
	/// </summary>
	private ArrayList GetMatchingShortcutsFromSavedChordMatches(int keycodeunsigned, System.Windows.Forms.Keys keysdown)
	{
		ArrayList list = new ArrayList(m_savedChordMatches.Count);
		foreach(ShortcutKey shortcut in m_savedChordMatches)
		{
			if(shortcut.MatchesSecondary(keycodeunsigned, keysdown) == true)
			{
				list.Add(shortcut);
			}
		}
		return list;
	}

	private void UpdateToolsFromCommand(PopupMenuTool popupMenu, UltraToolbarsManager InToolbarsManager, Hashtable CommandsForManager)
	{
		foreach(ToolBase currentTool in popupMenu.Tools)
		{
			CommandDefinition childCommand = this.GetCommandFromTool(currentTool, InToolbarsManager, CommandsForManager);
			if(childCommand != null)
			{
				this.UpdateToolStatus(currentTool, childCommand);
			}
			if(currentTool is PopupMenuTool)
			{
				this.UpdateToolsFromCommand((PopupMenuTool) currentTool, InToolbarsManager, CommandsForManager);
			}
		}
	}				

	/// <summary>
	/// The command's Visible flag decides whether its shortcut text is shown. The same text is
	/// written to the tool's underlying tool and attached parent tool so that shared instances
	/// agree.
	/// </summary>
	private void UpdateToolStatus(ToolBase tool, CommandDefinition cmd)
	{
		bool enabled = cmd.Visible;
		if(enabled == true)
		{
			ActionNode context = this.GetCurrentCommandContext();
			ShortcutKey shortcut = cmd.FindShortcut(context);
			// update keybinding.
			this.UpdateKeyboardBindingForTool(tool.SharedProps, shortcut, cmd.Category, enabled);

			// Update related tools
			if(tool.UnderlyingTool != null)
			{
				this.UpdateKeyboardBindingForTool(tool.UnderlyingTool.SharedProps, shortcut, cmd.Category, enabled);
			}
			if(tool.AttachedParentTool != null)
			{
				this.UpdateKeyboardBindingForTool(tool.AttachedParentTool.SharedProps, shortcut, cmd.Category, enabled);
			}
		}
		else
		{
			this.UpdateKeyboardBindingForTool(tool.SharedProps, null, cmd.Category, enabled);				
			if(tool.UnderlyingTool != null)
			{
				this.UpdateKeyboardBindingForTool(tool.UnderlyingTool.SharedProps, null, cmd.Category, enabled);
			}
			if(tool.AttachedParentTool != null)
			{
				this.UpdateKeyboardBindingForTool(tool.AttachedParentTool.SharedProps, null, cmd.Category, enabled);
			}
		}
	}

	/// <summary>
	/// Only when there is no shortcut, no category and the command is hidden is the tool's own
	/// shortcut simply cleared. Otherwise the description is the shortcut's text, else the
	/// category, else an empty string. Example: no shortcut and category "Edit" gives "Edit".
	/// </summary>
	private void UpdateKeyboardBindingForTool(SharedProps tool, ShortcutKey shortcut, string scheme, bool enabled)
	{
		if(shortcut == null && scheme == null && enabled == false)
		{
			if(tool.Shortcut != Shortcut.None)
			{
				tool.Shortcut = Shortcut.None;
			}
		}
		else
		{				
			string description = scheme;
			if(shortcut != null)
			{
				description = shortcut.Text;
			}

			if(description == null)
			{
				description = String.Empty;
			}

			// The fields are looked up once after a ReflectionPermission demand. A
			// SecurityException leaves them null, and then nothing is written.
			if(s_shortcutField == null || s_descriptionField == null || s_noShortcutField == null)
			{
				Type toolTypeInformation = typeof(SharedProps);
				ReflectionPermission refPermission = new ReflectionPermission(ReflectionPermissionFlag.AllFlags);
				try
				{
					refPermission.Demand();
					s_shortcutField = toolTypeInformation.GetField(StringTable.a(")25(.9/."), BindingFlags.NonPublic|BindingFlags.Instance);
					s_descriptionField = toolTypeInformation.GetField(StringTable.a(")25(.9/.\t.(34="), BindingFlags.NonPublic|BindingFlags.Instance);
					s_noShortcutField = toolTypeInformation.GetField(StringTable.a(")25(.9/.\t.(34=\u000C;6/?"), BindingFlags.NonPublic|BindingFlags.Instance);
				}											
				catch(SecurityException)
				{
				}					
			}
			
			if(s_shortcutField != null && s_descriptionField != null && s_noShortcutField != null)
			{				
				// The first and third fields receive m_noShortcut and the second receives the
				// description, so the tool shows text without a shortcut value of its own.
				if(tool.Shortcut != m_noShortcut && s_shortcutField != null)
				{					
					s_shortcutField.SetValue(tool, m_noShortcut);
				}
				if(s_descriptionField != null)
				{					
					s_descriptionField.SetValue(tool, description);
				}
				if(s_noShortcutField != null)
				{					
					s_noShortcutField.SetValue(tool, m_noShortcut);
				}
			}
		}
	}

	/// <summary>
	/// The context comes from the nearest provider form in the owner chain. If there is no
	/// provider, or its id is unknown, the result is null.
	/// </summary>
	private ActionNode GetCurrentCommandContext()
	{
		CommandContextProvider provider = ((object) this.GetFormType(typeof(CommandContextProvider))) as CommandContextProvider;
		if(provider != null)
		{
			return this.GetContext(provider.GetCommandContextId());
		}
		return null;
	}
	
	private void DisplayConfigurationDialog()
	{
		using(KeyboardMappingDialog form = new KeyboardMappingDialog())
		{
			form.LoadCommands();
			form.ShowDialog();
		}
	}

	/// <summary>
	/// Picks a binding class by tool type. Any other type gets the plain ToolBinding.
	/// </summary>
	private ToolBinding CreateToolBinding(ToolBase tool)
	{
		if(tool is ComboBoxTool)
		{
			return new ComboToolBinding(tool);
		}
		if(tool is TextBoxTool)
		{
			return new TextToolBinding(tool);
		}
		if(tool is PopupColorPickerTool)
		{
			return new ColorToolBinding(tool);
		}
		return new ToolBinding(tool);
	}

	/// <summary>
	/// Wraps the child's binding together with its popup menu, so status for a menu item is applied
	/// through the menu.
	/// </summary>
	private ToolState CreatePopupMenuStatus(PopupMenuTool popupMenu, ToolBase tool)
	{
		ToolBinding binding = this.CreateToolBinding(tool);
		return new PopupMenuBinding(popupMenu, binding);
	}

	public static CommandRouter Instance
	{
		get { return GetInstance(); }
	}

	public KeyboardMappingScheme ActiveScheme
	{
		get { return m_keyboardMappingScheme; }
	}

	public KeyboardMappingScheme BaseScheme
	{
		get { return m_baseKeyboardMappingScheme; }
	}

	public ActionNode ActiveContext
	{
		get { return this.CurrentContext; }
	}

	/// <summary>
	/// Null while CommandsEnabled is false. That also stops new commands and bindings from being
	/// scoped to the stacked context.
	/// </summary>
	public ActionNode CurrentContext
	{
		get
		{
			if(this.CommandsEnabled && m_contextStack.Count > 0)
			{
				return (ActionNode) m_contextStack.Peek();
			}
			return null;
		}
	}

	public bool CommandsEnabled
	{
		get { return m_commandsEnabled; }
		set { m_commandsEnabled = value; }
	}

	public static MessageState CurrentMessage
	{
		get { return m_messageState; }
	}

	public bool Suspended
	{
		get { return m_bFilterOutMessages; }
		set { m_bFilterOutMessages = value; }
	}

	public ToolbarStyle DefaultStyle
	{
		get { return m_defaultStyle; }
		set { m_defaultStyle = value; }
	}

	public bool AllowCustomizing
	{
		get { return m_allowCustomizing; }
		set { m_allowCustomizing = value; }
	}

	private void EH_ApplicationIdle(object sender, System.EventArgs e)
	{
		try
		{
			// Refreshes the active form's toolbars, and those of its active MDI child, at most
			// once a second unless a refresh is forced.
			TimeSpan elapsed = DateTime.Now - m_lastTime;
			if(m_bForceUpdateUI == true || elapsed.TotalSeconds >= 1.0)
			{										
				if(Form.ActiveForm != null)
				{
					UltraToolbarsManager manager = UltraToolbarsManager.FromForm(Form.ActiveForm);
					if(manager != null)
					{
						this.SetItemStatusForToolbarManager(manager);
						if(manager.ActiveMdiChildManager != null)
						{
							this.SetItemStatusForToolbarManager(manager.ActiveMdiChildManager);
						}
					}
				}					
				m_lastTime = DateTime.Now;
				m_bForceUpdateUI = false;
			}
			
			this.idleTickCount++;
			// The fiftieth idle event triggers a call into ApplicationHost. At every later
			// multiple of 50, the process exits with code 1 if a debugger is attached.
			if(idleTickCount == 50)
			{
				ApplicationHost.cou(ApplicationHost.a());
			}
			else if((idleTickCount % 50) == 0 && System.Diagnostics.Debugger.IsAttached)
			{
				System.Environment.Exit(1);
			}
		}
		catch (Exception e1)
		{
			ErrorPolicy.GetInstance().ReportError(e1, true);
		}
	}

	/// <summary>
	/// Runs on the timer every 250 ms. It ends the process with code 1 when a debugger is attached
	/// and otherwise does nothing.
	/// </summary>
	private static void UpdateUI(object o)
	{
		if(System.Diagnostics.Debugger.IsAttached)
		{
			System.Environment.Exit(1);
		}			
	}

	/// <summary>
	/// Handles the replacement button added to the customizer, opening the keyboard mapping dialog
	/// with message filtering suspended.
	/// </summary>
	void EH_DoneButtonClick(object sender, System.EventArgs e)
	{
		this.ShowCustomizeDialog();
	}
}
