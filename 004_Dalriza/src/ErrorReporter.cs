using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;
using System.Windows.Forms;
using Dalriza.Common;

/// <summary>
/// The base of the application controller: the one running instance, its settings in the registry,
/// the recent models, the model windows, and the run of the application through the handlers that
/// the controller sets: settings, the check, the main form, the initial document, saving the
/// settings on exit. Errors of the program reach it (ReportError).
/// </summary>
public class ErrorReporter
{
	/// <summary>The registry key (under the current user) that holds the settings.</summary>
	public static string RegistryKeyPath = @"Software\Dalriza\SequenceDiagramEditor";

	/// <summary>The type id of this application; its windows refuse to run in another.</summary>
	private const int SequenceDiagramEditorType = 1417089588;
	private const int MaxModelMRUItems = 9;

	private static ErrorReporter s_instance;

	private TheRegistryDataManager m_registryDataManager;
	private MRUItemList m_fileMRUList;
	private ArrayList m_modelLoaders = new ArrayList();
	private ArrayList m_modelSavers = new ArrayList();
	private ArrayList m_modelForms = new ArrayList();
	private ApplicationContext m_context = new ApplicationContext();
	private bool m_allowModelManagement;
	private bool m_autoLoadRecentDocument;
	private string m_modelDocumentFolderPath;
	private string m_clientApplicationHelpPath;
	private Form m_mainForm;

	private ModelMenuSaver m_primaryHelpHandler;
	private ModelMenuSaver m_secondaryHelpHandler;
	private ModelMenuSaver m_customActionHandler;
	private ModelMenuSaver m_configureApplicationStateFinalizer;
	private ModelMenuSaver m_saveApplicationState;
	private ModelMenuSaver m_mainFormCreator;
	private ModelMenuLoader m_createChildObjectFinalizer;
	private ModelMenuLoader m_defaultDocumentLoader;
	private ModelMenuLoader m_customCheckHandler;

	public ErrorReporter()
	{
		s_instance = this;
		m_registryDataManager = new TheRegistryDataManager(RegistryKeyPath);
		m_fileMRUList = new MRUItemList(MaxModelMRUItems);
	}

	public static ErrorReporter Instance
	{
		get
		{
			return s_instance;
		}
	}

	// --------------------------------------------------------------------------
	/// <summary>
	/// Runs the application: loads the settings, checks, creates the main form, opens the initial
	/// document, and while a model window is open handles its messages; saves the settings at the end.
	/// </summary>
	public void Run()
	{
		ThreadExceptionEventHandler exceptionHandler = new ThreadExceptionEventHandler(OnThreadException);
		Application.ThreadException += exceptionHandler;
		try
		{
			Invoke(ConfigureApplicationStateFinalizer);
			m_allowModelManagement = true;

			if ((CustomCheckHandler == null) || CustomCheckHandler())
			{
				Invoke(MainFormCreator);

				bool opened = (CreateChildObjectFinalizer != null) && CreateChildObjectFinalizer();
				if (!opened && (DefaultDocumentLoader != null))
				{
					DefaultDocumentLoader();
				}

				if (m_modelForms.Count > 0)
				{
					Application.Run(m_context);
				}
			}

			Invoke(SaveApplicationState);
		}
		finally
		{
			Application.ThreadException -= exceptionHandler;
			m_allowModelManagement = false;
			if (m_mainForm != null)
			{
				m_mainForm.Dispose();
				m_mainForm = null;
			}
		}
	}

	private static void Invoke(ModelMenuSaver handler)
	{
		if (handler != null)
		{
			handler();
		}
	}

	private void OnThreadException(object sender, ThreadExceptionEventArgs e)
	{
		ReportError(e.Exception, true);
	}

	// --------------------------------------------------------------------------
	/// <summary>Records an error of the program, and shows it in the error dialog when showDialog.</summary>
	public void ReportError(Exception exception, bool showDialog)
	{
		ExceptionHandler.LogException(exception);

		if (showDialog)
		{
			ExceptionHandler.ShowErrorDialog(Application.ProductName, ExceptionHandler.InfoText, ExceptionHandler.GetStandardExceptionId(exception), exception, false);
		}
	}

	// --------------------------------------------------------------------------
	/// <summary>Opens the help page of a topic from the application's help folder.</summary>
	public void GetHelp(string topic)
	{
		try
		{
			Process.Start(Path.Combine(ClientApplicationHelpPath, topic + ".htm"));
		}
		catch (Win32Exception ex)
		{
			ReportError(ex, true);
		}
	}

	/// <summary>
	/// Whether this copy is registered. No registration is installed on this machine and nothing
	/// in the program installs one: the program runs its unregistered path.
	/// </summary>
	public bool IsRegistered()
	{
		return false;
	}

	public Preferences GetPreferences()
	{
		return SettingsRegistry.GetPreferences();
	}

	// --------------------------------------------------------------------------
	public void AddModelLoader(ModelMenuLoader loader)
	{
		m_modelLoaders.Add(loader);
	}

	public void AddModelSaver(ModelMenuSaver saver)
	{
		m_modelSavers.Add(saver);
	}

	/// <summary>The open command: the first loader that opens a model ends it.</summary>
	public bool LoadModelFromMenu()
	{
		foreach (ModelMenuLoader loader in m_modelLoaders)
		{
			if (loader())
			{
				return true;
			}
		}

		return false;
	}

	/// <summary>The save command: every saver runs.</summary>
	public void SaveModelFromMenu()
	{
		foreach (ModelMenuSaver saver in m_modelSavers)
		{
			saver();
		}
	}

	// --------------------------------------------------------------------------
	/// <summary>
	/// Creates a model of the given type and opens its window (of formType, or the model window that
	/// takes that model). With no model type the window creates its own model.
	/// </summary>
	public bool CreateNewModel(Type modelType, Type formType)
	{
		object model = (modelType != null) ? Activator.CreateInstance(modelType) : null;

		return OpenModelForm(model, formType) != null;
	}

	/// <summary>
	/// Reads a model from a file and opens its window; the file goes to the recent models.
	/// </summary>
	public bool LoadModelFromFile(string path, Type modelType, Type formType)
	{
		if (!File.Exists(path))
		{
			return false;
		}

		object model = ModelFile.Read(path);

		if ((modelType != null) && !modelType.IsInstanceOfType(model))
		{
			return false;
		}

		if (OpenModelForm(model, formType) == null)
		{
			return false;
		}

		FileMRUList.Insert(Path.GetFileNameWithoutExtension(path), path, null, false);
		return true;
	}

	/// <summary>
	/// Writes a model to a file, as LoadModelFromFile reads it; what the editor windows of its
	/// model window changed goes into the model first.
	/// </summary>
	public void SaveModelToFile(object model, string path)
	{
		foreach (ModelEditorFormBase form in m_modelForms)
		{
			foreach (Form child in (form.ModelObject == model) ? form.MdiChildren : new Form[0])
			{
				if (child is EditorFormBase)
				{
					((EditorFormBase)child).SaveChanges();
				}
			}
		}
		ModelFile.Write((ModelNode)model, path);

		FileMRUList.Insert(Path.GetFileNameWithoutExtension(path), path, null, false);
	}

	/// <summary>When nothing else opened at start: a new, empty model.</summary>
	public bool OpenFallbackDocument()
	{
		return CreateNewModel(null, null);
	}

	private Form OpenModelForm(object model, Type formType)
	{
		Type[] signature = (model != null) ? new Type[] { model.GetType() } : Type.EmptyTypes;
		ConstructorInfo constructor = null;

		if (formType != null)
		{
			constructor = formType.GetConstructor(signature);
		}
		else
		{
			foreach (Type type in GetType().Assembly.GetTypes())
			{
				if (type.IsSubclassOf(typeof(ModelEditorFormBase)) && !type.IsAbstract)
				{
					constructor = type.GetConstructor(signature);
					if (constructor != null)
					{
						break;
					}
				}
			}
		}

		if (constructor == null)
		{
			return null;
		}

		Form form = (Form)constructor.Invoke((model != null) ? new object[] { model } : new object[0]);
		m_modelForms.Add(form);
		form.FormClosed += new FormClosedEventHandler(OnModelFormClosed);
		form.Show();
		return form;
	}

	private void OnModelFormClosed(object sender, FormClosedEventArgs e)
	{
		m_modelForms.Remove(sender);

		if (m_modelForms.Count == 0)
		{
			m_context.ExitThread();
		}
	}

	public void SetModelDocumentFolderPath(string path)
	{
		m_modelDocumentFolderPath = path;
	}

	#region ErrorReporter properties ***

	public string ModelDocumentFolderPath
	{
		get
		{
			return m_modelDocumentFolderPath;
		}
	}

	public Form[] ModelForms
	{
		get
		{
			return (Form[])m_modelForms.ToArray(typeof(Form));
		}
	}

	public bool AllowModelManagement
	{
		get
		{
			return m_allowModelManagement;
		}
	}

	public int ApplicationType
	{
		get
		{
			return SequenceDiagramEditorType;
		}
	}

	public TheRegistryDataManager TheRegistryDataManager
	{
		get
		{
			return m_registryDataManager;
		}
	}

	/// <summary>The recently used model files; the application keeps (and saves) its own.</summary>
	public virtual MRUItemList FileMRUList
	{
		get
		{
			return m_fileMRUList;
		}
	}

	public bool AutoLoadRecentDocument
	{
		get
		{
			return m_autoLoadRecentDocument;
		}
		set
		{
			m_autoLoadRecentDocument = value;
		}
	}

	public Form MainForm
	{
		get
		{
			return m_mainForm;
		}
		set
		{
			m_mainForm = value;
		}
	}

	public string ClientApplicationHelpPath
	{
		get
		{
			return m_clientApplicationHelpPath;
		}
		set
		{
			m_clientApplicationHelpPath = value;
		}
	}

	public ModelMenuSaver PrimaryHelpHandler
	{
		get { return m_primaryHelpHandler; }
		set { m_primaryHelpHandler = value; }
	}

	public ModelMenuSaver SecondaryHelpHandler
	{
		get { return m_secondaryHelpHandler; }
		set { m_secondaryHelpHandler = value; }
	}

	public ModelMenuSaver CustomActionHandler
	{
		get { return m_customActionHandler; }
		set { m_customActionHandler = value; }
	}

	public ModelMenuSaver ConfigureApplicationStateFinalizer
	{
		get { return m_configureApplicationStateFinalizer; }
		set { m_configureApplicationStateFinalizer = value; }
	}

	public ModelMenuSaver SaveApplicationState
	{
		get { return m_saveApplicationState; }
		set { m_saveApplicationState = value; }
	}

	public ModelMenuSaver MainFormCreator
	{
		get { return m_mainFormCreator; }
		set { m_mainFormCreator = value; }
	}

	public ModelMenuLoader CreateChildObjectFinalizer
	{
		get { return m_createChildObjectFinalizer; }
		set { m_createChildObjectFinalizer = value; }
	}

	public ModelMenuLoader DefaultDocumentLoader
	{
		get { return m_defaultDocumentLoader; }
		set { m_defaultDocumentLoader = value; }
	}

	public ModelMenuLoader CustomCheckHandler
	{
		get { return m_customCheckHandler; }
		set { m_customCheckHandler = value; }
	}
	#endregion
}
