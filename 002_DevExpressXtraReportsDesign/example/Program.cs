using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using DevExpress.XtraReports.Design;
using DevExpress.XtraReports.UI;
using Microsoft.VisualStudio.TemplateWizard;

/// <summary>
/// Plays Visual Studio: builds the stand-in Visual Studio with the active project given on the
/// command line and calls the project's start for the job.
/// </summary>
static class Program {
	const string Usage = "usage: VisualStudioExample repx|report-wizard|designer <project file> <target framework moniker> [--url <ProjectUrl>] [--output <output assembly>] [--packages <local packages folder>] [--installer-fails]\n" +
		"The project's App.config or Web.config is the one beside its project file.";
	[STAThread]
	static int Main(string[] args) {
		string Option(string name) => args.SkipWhile(arg => arg != name).Skip(1).FirstOrDefault();
		if(args.Length < 3) {
			Console.Error.WriteLine(Usage);
			return 2;
		}
		if(Option("--packages") != null)
			Environment.SetEnvironmentVariable("NugetPackagesPath", Option("--packages"));
		string output = Option("--output") ?? Path.ChangeExtension(args[1], ".dll");
		// Visual Studio finds the project's output assembly where the project builds it.
		AppDomain.CurrentDomain.AssemblyResolve += (sender, e) => new AssemblyName(e.Name).Name == Path.GetFileNameWithoutExtension(output) ? Assembly.LoadFrom(output) : null;
		var visualStudio = new VisualStudio.StandIns.VisualStudio(args[1], args[2], Option("--url"), output) { NuGetInstallerFails = args.Contains("--installer-fails") };
		try {
			if(args[0] == "repx")
				AddReportItem(new RepxTemplateWizard(), visualStudio, "Report1.repx");
			else if(args[0] == "report-wizard")
				AddReportItem((IWizard)Activator.CreateInstance(Type.GetType("DevExpress.XtraReports.Design.ReportTemplateWizard, DevExpress.XtraReports.Design")), visualStudio, "Report1.cs");
			else if(args[0] == "designer")
				NetCoreReportDesigner.ShowDesigner(visualStudio, new XtraReport());
			else {
				Console.Error.WriteLine(Usage);
				return 2;
			}
		} catch(WizardCancelledException) {
			Console.WriteLine("The wizard was cancelled: no item added.");
			return 1;
		}
		if(visualStudio.Output.Length > 0)
			Console.Write("Output window:" + Environment.NewLine + visualStudio.Output);
		return 0;
	}
	/// <summary>
	/// Runs the item template's wizard as Visual Studio does for Add New Item, writing the item
	/// into the project's folder.
	/// </summary>
	static void AddReportItem(IWizard wizard, VisualStudio.StandIns.VisualStudio visualStudio, string itemName) {
		var replacements = new Dictionary<string, string> { { "$rootname$", itemName } };
		wizard.RunStarted(visualStudio, replacements, WizardRunKind.AsNewItem, new object[0]);
		string path = Path.Combine(Path.GetDirectoryName(visualStudio.Project.FullName), itemName);
		if(wizard.ShouldAddProjectItem(path)) {
			File.WriteAllText(path, string.Join(Environment.NewLine, replacements.Select(pair => "// " + pair.Key + " = " + pair.Value)) + Environment.NewLine);
			wizard.ProjectItemFinishedGenerating(visualStudio.Project.ProjectItems.AddFromFile(path));
		}
		wizard.RunFinished();
		Console.WriteLine("Added " + path + ":");
		Console.Write(File.ReadAllText(path));
		Console.WriteLine(File.ReadAllText(visualStudio.Project.FullName));
	}
}
