using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Application-wide values and services that the library calls: the line break of reports, the version text,
/// showing dialogs, and keeping the keyboard shortcut schemes between runs.
/// </summary>
public class ApplicationHost
{
	private static Assembly settingsAssembly;
	private static bool settingsLoaded;

	private ApplicationHost()
	{
	}

	/// <summary>The line break of reports.</summary>
	public static readonly string NewLine = Environment.NewLine;

	/// <summary>What a combo editor puts in for a space that must not break (Ctrl+Alt+Enter): a no-break space.</summary>
	public static readonly string spaceReplacer = "\u00A0";

	/// <summary>The line break a report field's text may hold; a text control keeps it as one character.</summary>
	public static readonly string SubstituteFieldMarker = "\r\n";

	/// <summary>Unit conversions of page measures.</summary>
	public class CalculationHelper
	{
		private CalculationHelper()
		{
		}

		/// <summary>Converts hundredths of an inch to twips (1440 to the inch).</summary>
		public static int InchToTwip100(int hundredths)
		{
			return hundredths * 1440 / 100;
		}
	}

	/// <summary>The version the application shows.</summary>
	public static string VersionText
	{
		get { return Application.ProductVersion; }
	}

	/// <summary>Shows a dialog over the given owner.</summary>
	public static DialogResult ShowDialog(Form dialog, IWin32Window owner)
	{
		return dialog.ShowDialog(owner);
	}

	/// <summary>Names the assembly whose keyboard shortcut schemes are kept.</summary>
	public static void a(Assembly assembly)
	{
		settingsAssembly = assembly;
	}

	/// <summary>Gets the assembly whose keyboard shortcut schemes are kept.</summary>
	public static Assembly a()
	{
		return settingsAssembly != null ? settingsAssembly : typeof(ApplicationHost).Assembly;
	}

	/// <summary>Saves the keyboard shortcut schemes (in the settings folder, made when it is missing).</summary>
	public static void cow()
	{
		Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile(a())));
		File.WriteAllBytes(SettingsFile(a()), CommandRouter.GetInstance().Serialize());
	}

	/// <summary>Loads the keyboard shortcut schemes saved for the assembly, once.</summary>
	public static void cou(Assembly assembly)
	{
		if (settingsLoaded)
			return;
		settingsLoaded = true;
		string file = SettingsFile(assembly);
		if (File.Exists(file))
			CommandRouter.GetInstance().Deserialize(File.ReadAllBytes(file));
	}

	private static string SettingsFile(Assembly assembly)
	{
		return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), assembly.GetName().Name + ".keys");
	}
}
