using System;
using System.Collections;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;

namespace SequenceDiagramEditor
{
	public partial class DiagramEditorForm
	{
		private System.ComponentModel.IContainer components;
		private UltraToolbarsManager m_toolbarsManager;
		private UltraDockManager m_dockManager;
		private UltraTabbedMdiManager m_tabManager;
		private UltraTabbedMdiManager m_manager;

		#region Windows Form Designer generated code
		protected override void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.m_toolbarsManager = new UltraToolbarsManager(this.components);
			this.m_dockManager = new UltraDockManager(this.components);
			this.m_tabManager = new UltraTabbedMdiManager(this.components);
			this.m_manager = this.m_tabManager;

			//
			// m_dockManager: the model tree and the classifier tree
			//
			this.m_dockManager.HostControl = this;
			this.m_dockManager.DockControl(this.ModelTreeView, "ModelTree", "Diagrams", DockedLocation.DockedLeft, 200);
			this.m_dockManager.DockControl(this.ReportTreeView, "ClassifierTree", "Classifiers", DockedLocation.DockedRight, 180);
			this.ModelTreeView.NodeSelected += new EventHandler<TreeNodeEventArgs>(this.ModelTreeView_NodeSelected);
			this.ModelTreeView.NodeDoubleClick += new ElementLinkEventHandler(this.ModelTreeView_NodeDoubleClick);
			this.ModelTreeView.KeyDown += new KeyEventHandler(this.ModelTreeView_KeyDown);
			this.ReportTreeView.NodeSelected += new EventHandler<TreeNodeEventArgs>(this.ReportTreeView_NodeSelected);
			this.ReportTreeView.NodeDoubleClick += new ElementLinkEventHandler(this.ReportTreeView_NodeDoubleClick);
			this.ReportTreeView.KeyDown += new KeyEventHandler(this.ReportTreeView_KeyDown);
			//
			// m_toolbarsManager: a tool for each command the window runs, in the menus (after the panes, so the menu bar spans the window)
			//
			PopupMenuTool fileMenu = new PopupMenuTool("FileMenu");
			fileMenu.SharedProps.Caption = "&File";
			PopupMenuTool viewMenu = new PopupMenuTool("ViewMenu");
			viewMenu.SharedProps.Caption = "&View";
			PopupMenuTool windowMenu = new PopupMenuTool("WindowMenu");
			windowMenu.SharedProps.Caption = "&Window";
			PopupMenuTool helpMenu = new PopupMenuTool("HelpMenu");
			helpMenu.SharedProps.Caption = "&Help";
			PopupMenuTool editMenu = new PopupMenuTool("EditMenu");
			editMenu.SharedProps.Caption = "&Edit";
			ButtonTool fileNewItem = new ButtonTool("FileNewItem");
			fileNewItem.SharedProps.Caption = "&New Item...";
			fileNewItem.SharedProps.Shortcut = Shortcut.CtrlN;
			ButtonTool fileNewFolder = new ButtonTool("FileNewFolder");
			fileNewFolder.SharedProps.Caption = "New &Folder...";
			ButtonTool fileNewSequenceDiagram = new ButtonTool("FileNewSequenceDiagram");
			fileNewSequenceDiagram.SharedProps.Caption = "New Se&quence Diagram...";
			ButtonTool fileNewClassifier = new ButtonTool("FileNewClassifier");
			fileNewClassifier.SharedProps.Caption = "New C&lassifier...";
			ButtonTool editUndo = new ButtonTool("EditUndo");
			editUndo.SharedProps.Caption = "&Undo";
			editUndo.SharedProps.Shortcut = Shortcut.CtrlZ;
			ButtonTool editRedo = new ButtonTool("EditRedo");
			editRedo.SharedProps.Caption = "&Redo";
			editRedo.SharedProps.Shortcut = Shortcut.CtrlY;
			ButtonTool editFind = new ButtonTool("EditFind");
			editFind.SharedProps.Caption = "&Find...";
			editFind.SharedProps.Shortcut = Shortcut.CtrlF;
			ButtonTool editReplace = new ButtonTool("EditReplace");
			editReplace.SharedProps.Caption = "R&eplace...";
			editReplace.SharedProps.Shortcut = Shortcut.CtrlH;
			ButtonTool viewZoom50 = new ButtonTool("ViewZoom50");
			viewZoom50.SharedProps.Caption = "Zoom &50%";
			ButtonTool viewZoom75 = new ButtonTool("ViewZoom75");
			viewZoom75.SharedProps.Caption = "Zoom &75%";
			ButtonTool viewZoom100 = new ButtonTool("ViewZoom100");
			viewZoom100.SharedProps.Caption = "Zoom &100%";
			ButtonTool viewZoom125 = new ButtonTool("ViewZoom125");
			viewZoom125.SharedProps.Caption = "Zoom 12&5%";
			ButtonTool viewZoom150 = new ButtonTool("ViewZoom150");
			viewZoom150.SharedProps.Caption = "Zoom 15&0%";
			ButtonTool viewZoom200 = new ButtonTool("ViewZoom200");
			viewZoom200.SharedProps.Caption = "Zoom &200%";
			ButtonTool viewZoom400 = new ButtonTool("ViewZoom400");
			viewZoom400.SharedProps.Caption = "Zoom &400%";
			ButtonTool viewZoomIn = new ButtonTool("ViewZoomIn");
			viewZoomIn.SharedProps.Caption = "Zoom &In";
			ButtonTool viewZoomOut = new ButtonTool("ViewZoomOut");
			viewZoomOut.SharedProps.Caption = "Zoom &Out";
			ButtonTool editSelectAll = new ButtonTool("EditSelectAll");
			editSelectAll.SharedProps.Caption = "Select &All";
			editSelectAll.SharedProps.Shortcut = Shortcut.CtrlA;
			ButtonTool editDelete = new ButtonTool("EditDelete");
			editDelete.SharedProps.Caption = "&Delete";
			editDelete.SharedProps.Shortcut = Shortcut.Del;
			ButtonTool editClear = new ButtonTool("EditClear");
			editClear.SharedProps.Caption = "Cle&ar";
			ButtonTool diagramBringToFront = new ButtonTool("DiagramBringToFront");
			diagramBringToFront.SharedProps.Caption = "Bring to &Front";
			ButtonTool diagramSendToBack = new ButtonTool("DiagramSendToBack");
			diagramSendToBack.SharedProps.Caption = "Send to &Back";
			ButtonTool editCut = new ButtonTool("EditCut");
			editCut.SharedProps.Caption = "Cu&t";
			editCut.SharedProps.Shortcut = Shortcut.CtrlX;
			ButtonTool editCopy = new ButtonTool("EditCopy");
			editCopy.SharedProps.Caption = "&Copy";
			editCopy.SharedProps.Shortcut = Shortcut.CtrlC;
			ButtonTool editPaste = new ButtonTool("EditPaste");
			editPaste.SharedProps.Caption = "&Paste";
			editPaste.SharedProps.Shortcut = Shortcut.CtrlV;
			ButtonTool editRename = new ButtonTool("EditRename");
			editRename.SharedProps.Caption = "Rena&me";
			editRename.SharedProps.Shortcut = Shortcut.F2;
			PopupMenuTool editInsertionPointMenu = new PopupMenuTool("EditInsertionPointMenu");
			editInsertionPointMenu.SharedProps.Caption = "Insertion &Point";
			ArrayList editInsertionPointTools = new ArrayList();
			foreach (string[] move in new string[][] {
				new string[] { "Left", "&Left" }, new string[] { "Right", "&Right" }, new string[] { "Up", "&Up" }, new string[] { "Down", "&Down" },
				new string[] { "PageUp", "Page U&p" }, new string[] { "PageDown", "Page Dow&n" }, new string[] { "Home", "&Home" }, new string[] { "End", "&End" } })
			{
				ButtonTool moveTool = new ButtonTool("EditIPMove" + move[0]);
				moveTool.SharedProps.Caption = "Move " + move[1];
				ButtonTool extendTool = new ButtonTool("EditIPMove" + move[0] + "Extend");
				extendTool.SharedProps.Caption = "Extend " + move[1].Replace("&", "");
				editInsertionPointTools.Add(moveTool);
				editInsertionPointTools.Add(extendTool);
			}
			ButtonTool viewInputForm = new ButtonTool("ViewInputForm");
			viewInputForm.SharedProps.Caption = "&Input Form...";
			ButtonTool diagramAddMessage = new ButtonTool("SequenceDiagramAddMessage");
			diagramAddMessage.SharedProps.Caption = "&Message";
			ButtonTool diagramAddCallMessage = new ButtonTool("SequenceDiagramAddCallMessage");
			diagramAddCallMessage.SharedProps.Caption = "&Call Message";
			ButtonTool diagramAddAsynchronousMessage = new ButtonTool("SequenceDiagramAddAsynchronousMessage");
			diagramAddAsynchronousMessage.SharedProps.Caption = "As&ynchronous Message";
			ButtonTool diagramAddReturnMessage = new ButtonTool("SequenceDiagramAddReturnMessage");
			diagramAddReturnMessage.SharedProps.Caption = "&Return Message";
			ButtonTool diagramAddCreateMessage = new ButtonTool("SequenceDiagramAddCreateMessage");
			diagramAddCreateMessage.SharedProps.Caption = "Create Messa&ge";
			ButtonTool diagramAddDestroyMessage = new ButtonTool("SequenceDiagramAddDestroyMessage");
			diagramAddDestroyMessage.SharedProps.Caption = "&Destroy Message";
			ButtonTool diagramAddDestroyElement = new ButtonTool("SequenceDiagramAddDestroyElement");
			diagramAddDestroyElement.SharedProps.Caption = "Destroy E&lement";
			ButtonTool diagramAddAction = new ButtonTool("SequenceDiagramAddAction");
			diagramAddAction.SharedProps.Caption = "&Action";
			ButtonTool diagramAddState = new ButtonTool("SequenceDiagramAddState");
			diagramAddState.SharedProps.Caption = "&State";
			ButtonTool diagramAddSteadyState = new ButtonTool("SequenceDiagramAddSteadyState");
			diagramAddSteadyState.SharedProps.Caption = "Steady State";
			ButtonTool diagramAddFlowNote = new ButtonTool("SequenceDiagramAddFlowNote");
			diagramAddFlowNote.SharedProps.Caption = "&Note";
			ButtonTool diagramFreeNoteInsert = new ButtonTool("SequenceDiagramFreeNoteInsert");
			diagramFreeNoteInsert.SharedProps.Caption = "Free N&ote";
			ButtonTool diagramAddSubDiagram = new ButtonTool("SequenceDiagramAddSubDiagram");
			diagramAddSubDiagram.SharedProps.Caption = "S&ub Diagram";
			ButtonTool diagramAddBlock = new ButtonTool("SequenceDiagramAddBlock");
			diagramAddBlock.SharedProps.Caption = "Bloc&k";
			ButtonTool diagramAddBlockEnd = new ButtonTool("SequenceDiagramAddBlockEnd");
			diagramAddBlockEnd.SharedProps.Caption = "Block &End";
			ButtonTool diagramAddScenarioStart = new ButtonTool("SequenceDiagramAddScenarioStart");
			diagramAddScenarioStart.SharedProps.Caption = "Scenar&io Start";
			ButtonTool diagramAddTimerStart = new ButtonTool("SequenceDiagramAddTimerStart");
			diagramAddTimerStart.SharedProps.Caption = "&Timer Start";
			ButtonTool diagramAddTimerStop = new ButtonTool("SequenceDiagramAddTimerStop");
			diagramAddTimerStop.SharedProps.Caption = "Timer Sto&p";
			ButtonTool diagramAddTimerExpiration = new ButtonTool("SequenceDiagramAddTimerExpiration");
			diagramAddTimerExpiration.SharedProps.Caption = "Timer E&xpiration";
			PopupMenuTool zoomMenu = new PopupMenuTool("ZoomMenu");
			zoomMenu.SharedProps.Caption = "&Zoom";
			PopupMenuTool diagramMenu = new PopupMenuTool("DiagramMenu");
			diagramMenu.SharedProps.Caption = "&Diagram";
			ButtonTool fileOpen = new ButtonTool("FileOpen");
			fileOpen.SharedProps.Caption = "&Open...";
			fileOpen.SharedProps.Shortcut = Shortcut.CtrlO;
			ButtonTool fileSave = new ButtonTool("FileSave");
			fileSave.SharedProps.Caption = "&Save...";
			fileSave.SharedProps.Shortcut = Shortcut.CtrlS;
			ButtonTool filePageSetup = new ButtonTool("FilePageSetup");
			filePageSetup.SharedProps.Caption = "Page Set&up...";
			ButtonTool filePrint = new ButtonTool("FilePrint");
			filePrint.SharedProps.Caption = "&Print...";
			ButtonTool filePrintPreview = new ButtonTool("FilePrintPreview");
			filePrintPreview.SharedProps.Caption = "Print Pre&view";
			ButtonTool filePrintDocumentation = new ButtonTool("FilePrintDocumentation");
			filePrintDocumentation.SharedProps.Caption = "Print &Documentation...";
			ButtonTool fileExportToPDF = new ButtonTool("FileExportToPDF");
			fileExportToPDF.SharedProps.Caption = "Export to &PDF...";
			ButtonTool fileExportToRTF = new ButtonTool("FileExportToRTF");
			fileExportToRTF.SharedProps.Caption = "Export to &RTF...";
			ButtonTool fileExportToImage = new ButtonTool("FileExportToImage");
			fileExportToImage.SharedProps.Caption = "Export to &Images...";
			ButtonTool fileClose = new ButtonTool("FileClose");
			fileClose.SharedProps.Caption = "&Close";
			ButtonTool fileExit = new ButtonTool("FileExit");
			fileExit.SharedProps.Caption = "E&xit";
			ButtonTool viewDiagramExplorer = new ButtonTool("ViewDiagramExplorer");
			viewDiagramExplorer.SharedProps.Caption = "&Diagram Explorer";
			StateButtonTool viewElementDocumentationTips = new StateButtonTool("ViewElementDocumentationTips");
			viewElementDocumentationTips.SharedProps.Caption = "Element D&ocumentation Tips";
			ButtonTool viewClassifierExplorer = new ButtonTool("ViewClassifierExplorer");
			viewClassifierExplorer.SharedProps.Caption = "&Classifier Explorer";
			ButtonTool windowNewApplicationWindow = new ButtonTool("WindowNewApplicationWindow");
			windowNewApplicationWindow.SharedProps.Caption = "&New Window";
			ButtonTool cascadeWindows = new ButtonTool("CascadeWindows");
			cascadeWindows.SharedProps.Caption = "&Cascade";
			ButtonTool helpHelp = new ButtonTool("HelpHelp");
			helpHelp.SharedProps.Caption = "&Help";
			helpHelp.SharedProps.Shortcut = Shortcut.F1;
			ButtonTool helpContents = new ButtonTool("HelpContents");
			helpContents.SharedProps.Caption = "&Contents";
			ButtonTool helpIndex = new ButtonTool("HelpIndex");
			helpIndex.SharedProps.Caption = "&Index";
			ButtonTool helpSendFeedback = new ButtonTool("HelpSendFeedback");
			helpSendFeedback.SharedProps.Caption = "Send &Feedback...";
			ButtonTool helpAbout = new ButtonTool("HelpAbout");
			helpAbout.SharedProps.Caption = "&About";
			ButtonTool fileNewBlankSystem = new ButtonTool("FileNewBlankSystem");
			fileNewBlankSystem.SharedProps.Caption = "New &Blank System";
			ButtonTool fileOpenItem = new ButtonTool("FileOpenItem");
			fileOpenItem.SharedProps.Caption = "Open I&tem";
			ListTool fileRecentSystemsList = new ListTool("FileRecentSystemsList");
			fileRecentSystemsList.SharedProps.Caption = "Recent S&ystems";
			ButtonTool diagramNextFreeNote = new ButtonTool("SequenceDiagramNextFreeNote");
			diagramNextFreeNote.SharedProps.Caption = "Next Free Note";
			ButtonTool diagramPreviousFreeNote = new ButtonTool("SequenceDiagramPreviousFreeNote");
			diagramPreviousFreeNote.SharedProps.Caption = "Pre&vious Free Note";
			ButtonTool diagramFreeNoteSetAnchor = new ButtonTool("SequenceDiagramFreeNoteSetAnchor");
			diagramFreeNoteSetAnchor.SharedProps.Caption = "Anchor Free Note";
			this.m_toolbarsManager.Tools.Add(diagramFreeNoteSetAnchor);
			ButtonTool helpGettingStarted = new ButtonTool("HelpGettingStarted");
			helpGettingStarted.SharedProps.Caption = "&Getting Started";
			PopupMenuTool toolsMenu = new PopupMenuTool("ToolsMenu");
			toolsMenu.SharedProps.Caption = "&Tools";
			ButtonTool toolsCustomizeKeyboard = new ButtonTool("ToolsCustomizeKeyboard");
			toolsCustomizeKeyboard.SharedProps.Caption = "Customize &Keyboard...";
			this.m_toolbarsManager.Tools.AddRange(new ToolBase[] { fileNewBlankSystem, fileOpenItem, fileRecentSystemsList, diagramNextFreeNote, diagramPreviousFreeNote, helpGettingStarted, toolsMenu, toolsCustomizeKeyboard });
			toolsMenu.Tools.AddTool("ToolsCustomizeKeyboard");
			PopupMenuTool classifierMenu = new PopupMenuTool("ClassifierMenu");
			classifierMenu.SharedProps.Caption = "&Classifier";
			ButtonTool classifierToolsImportFromDiagrams = new ButtonTool("ClassifierToolsImportFromDiagrams");
			classifierToolsImportFromDiagrams.SharedProps.Caption = "&Import from Diagrams";
			this.m_toolbarsManager.Tools.AddRange(new ToolBase[] { classifierMenu, classifierToolsImportFromDiagrams });
			classifierMenu.Tools.AddTool("ClassifierToolsImportFromDiagrams");
			this.m_toolbarsManager.Tools.AddRange(new ToolBase[] {
				fileMenu, editMenu, viewMenu, windowMenu, helpMenu,
				fileNewItem, fileNewFolder, fileNewSequenceDiagram, fileNewClassifier,
				fileOpen, fileSave, filePageSetup, filePrint, filePrintPreview, filePrintDocumentation, fileExportToPDF, fileExportToRTF, fileExportToImage, fileClose, fileExit,
				editUndo, editRedo, editFind, editReplace,
				zoomMenu, diagramMenu,
				viewZoom50, viewZoom75, viewZoom100, viewZoom125, viewZoom150, viewZoom200, viewZoom400, viewZoomIn, viewZoomOut, editSelectAll, editDelete, editClear, diagramBringToFront, diagramSendToBack,
				editCut, editCopy, editPaste, viewInputForm, editRename,
				diagramAddMessage, diagramAddCallMessage, diagramAddAsynchronousMessage, diagramAddReturnMessage, diagramAddCreateMessage, diagramAddDestroyMessage, diagramAddDestroyElement, diagramAddAction, diagramAddState, diagramAddSteadyState, diagramAddFlowNote, diagramFreeNoteInsert, diagramAddSubDiagram, diagramAddBlock, diagramAddBlockEnd, diagramAddScenarioStart, diagramAddTimerStart, diagramAddTimerStop, diagramAddTimerExpiration,
				viewDiagramExplorer, viewClassifierExplorer, viewElementDocumentationTips,
				windowNewApplicationWindow, cascadeWindows,
				helpHelp, helpContents, helpIndex, helpSendFeedback, helpAbout});
			this.m_toolbarsManager.Tools.Add(editInsertionPointMenu);
			this.m_toolbarsManager.Tools.AddRange((ToolBase[])editInsertionPointTools.ToArray(typeof(ToolBase)));
			foreach (ToolBase tool in editInsertionPointTools)
			{
				editInsertionPointMenu.Tools.AddTool(tool.Key);
			}
			fileMenu.Tools.AddToolRange(new string[] { "FileNewBlankSystem", "FileNewItem", "FileNewFolder", "FileNewSequenceDiagram", "FileNewClassifier", "FileOpen", "FileOpenItem", "FileSave", "FilePageSetup", "FilePrint", "FilePrintPreview", "FilePrintDocumentation", "FileExportToPDF", "FileExportToRTF", "FileExportToImage", "FileClose", "FileRecentSystemsList", "FileExit" });
			editMenu.Tools.AddToolRange(new string[] { "EditUndo", "EditRedo", "EditCut", "EditCopy", "EditPaste", "EditSelectAll", "EditDelete", "EditClear", "EditRename", "EditInsertionPointMenu", "ViewInputForm", "EditFind", "EditReplace" });
			zoomMenu.Tools.AddToolRange(new string[] { "ViewZoom50", "ViewZoom75", "ViewZoom100", "ViewZoom125", "ViewZoom150", "ViewZoom200", "ViewZoom400", "ViewZoomIn", "ViewZoomOut" });
			diagramMenu.Tools.AddToolRange(new string[] { "SequenceDiagramAddMessage", "SequenceDiagramAddCallMessage", "SequenceDiagramAddAsynchronousMessage", "SequenceDiagramAddReturnMessage", "SequenceDiagramAddCreateMessage", "SequenceDiagramAddDestroyMessage", "SequenceDiagramAddDestroyElement", "SequenceDiagramAddAction", "SequenceDiagramAddState", "SequenceDiagramAddSteadyState", "SequenceDiagramAddFlowNote", "SequenceDiagramFreeNoteInsert", "SequenceDiagramNextFreeNote", "SequenceDiagramPreviousFreeNote", "SequenceDiagramFreeNoteSetAnchor", "SequenceDiagramAddSubDiagram", "SequenceDiagramAddBlock", "SequenceDiagramAddBlockEnd", "SequenceDiagramAddScenarioStart", "SequenceDiagramAddTimerStart", "SequenceDiagramAddTimerStop", "SequenceDiagramAddTimerExpiration", "DiagramBringToFront", "DiagramSendToBack" });
			ButtonTool diagramChangeElementType = new ButtonTool("DiagramChangeElementType");
			diagramChangeElementType.SharedProps.Caption = "&Change Element Type...";
			this.m_toolbarsManager.Tools.Add(diagramChangeElementType);
			diagramMenu.Tools.AddTool("DiagramChangeElementType");
			ButtonTool diagramAddElseBlock = new ButtonTool("SequenceDiagramAddElseBlock");
			diagramAddElseBlock.SharedProps.Caption = "E&lse Block";
			this.m_toolbarsManager.Tools.Add(diagramAddElseBlock);
			diagramMenu.Tools.AddTool("SequenceDiagramAddElseBlock");
			viewMenu.Tools.AddToolRange(new string[] { "ZoomMenu", "ViewDiagramExplorer", "ViewClassifierExplorer", "ViewElementDocumentationTips" });
			windowMenu.Tools.AddToolRange(new string[] { "WindowNewApplicationWindow", "CascadeWindows" });
			helpMenu.Tools.AddToolRange(new string[] { "HelpHelp", "HelpContents", "HelpIndex", "HelpGettingStarted", "HelpSendFeedback", "HelpAbout" });
			UltraToolbar mainMenu = new UltraToolbar("MainMenu");
			mainMenu.IsMainMenuBar = true;
			this.m_toolbarsManager.Toolbars.AddRange(new UltraToolbar[] { mainMenu });
			mainMenu.Tools.AddToolRange(new string[] { "FileMenu", "EditMenu", "ViewMenu", "DiagramMenu", "ClassifierMenu", "ToolsMenu", "WindowMenu", "HelpMenu" });
			this.m_toolbarsManager.DockWithinContainer = this;
			this.m_toolbarsManager.ToolClick += new ToolClickEventHandler(this.m_toolbarsManager_ToolClick);
			this.m_toolbarsManager.BeforeToolDropdown += new BeforeToolDropdownEventHandler(this.m_toolbarsManager_BeforeToolDropdown);
			//
			// m_tabManager: the views as tabs
			//
			this.m_tabManager.MdiParent = this;
			this.m_manager.ActiveTabChanged += new EventHandler(this.OnActiveTabChanged);
			//
			// DiagramEditorForm
			//
			this.ClientSize = new System.Drawing.Size(900, 640);
			this.StartPosition = FormStartPosition.WindowsDefaultLocation;
			this.RegisterCommands(new CommandRouter.ToolVisitor(TryGetCommand));
		}
		#endregion

		private void m_toolbarsManager_ToolClick(object sender, ToolClickEventArgs e)
		{
			// the command router runs the tools that name a command (RegisterCommands)
			if (e.Tool.Key == "CascadeWindows")
			{
				LayoutMdi(MdiLayout.Cascade);
			}
		}
	}
}
