/*
 * Item template wizard that adds a report to a .NET Standard or ASP.NET Core project, then
 * installs the reporting core NuGet package from the local packages folder. RunStarted wraps the
 * IDE automation object as a service provider and rejects unsupported projects by showing a
 * message and cancelling. It then gets the package installer from the component model, which
 * ProjectItemFinishedGenerating uses afterwards. ReportStorageServiceInteractiveReplacer registers
 * both storage tools when constructed and clears both registrations on Dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraReports.Native;
using EnvDTE;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.TemplateWizard;

namespace DevExpress.XtraReports.Design {
	class ReportStorageServiceInteractiveReplacer : IDisposable {
		public ReportStorageServiceInteractiveReplacer(IReportStorageToolInteractive reportStorageToolInteractive, IReportStorageTool reportStorageTool) {
			ReportStorageServiceInteractive.RegisterTool(reportStorageToolInteractive);
			ReportStorageService.RegisterTool(reportStorageTool);
		}
		public void Dispose() {
			ReportStorageServiceInteractive.RegisterTool(null);
			ReportStorageService.RegisterTool(null);
		}
	}
	public class RepxTemplateWizard : IWizard {
		public const string TemplateName = "DevExpress v18.1 Report (.NET Standard)";
		const string ReportingCorePackageName = "DevExpress.Reporting.Core";
		global::NuGet.VisualStudio.IVsPackageInstaller vsPackageInstaller;
		public RepxTemplateWizard() {
		}
		public void BeforeOpeningFile(ProjectItem projectItem) {
		}
		public void ProjectFinishedGenerating(Project project) {
		}
		public void RunStarted(object automationObject, Dictionary<string, string> replacementsDictionary, WizardRunKind runKind, object[] customParams) 
		{
			var vsServiceProvider = (Microsoft.VisualStudio.OLE.Interop.IServiceProvider)automationObject;
			var serviceProvider = new ServiceProvider(vsServiceProvider);
			RunStartedCore(serviceProvider);
		}
		void RunStartedCore(IServiceProvider serviceProvider) {
			// Validation throws before the installer is created, so an unsupported project never
			// gets one.
			ValidateProject(serviceProvider);
			var componentModel = serviceProvider.GetService(typeof(Microsoft.VisualStudio.ComponentModelHost.SComponentModel)) as Microsoft.VisualStudio.ComponentModelHost.IComponentModel;
			// Without the component model, vsPackageInstaller stays null and
			// ProjectItemFinishedGenerating installs nothing.
			if(componentModel != null) {
				this.vsPackageInstaller = new DevExpress.XtraReports.Design.NuGet.VsPackageInstallerInterfaceAcessor(componentModel.DefaultExportProvider.GetExportedValue<global::NuGet.VisualStudio.IVsPackageInstaller>());
			}
		}
		public bool ShouldAddProjectItem(string filePath) {
			return true;
		}
		public void ProjectItemFinishedGenerating(ProjectItem projectItem) {
			// A missing installer, packages folder or matching .nupkg ends the method quietly; the
			// item stays added without the package.
			if(this.vsPackageInstaller == null)
				return;
			string nugetPackagesPath = SystemHelper.NugetPackagesPath;
			if(!Directory.Exists(nugetPackagesPath))
				return;
			// Only the first matching file is used; when several versions are present, enumeration
			// order decides which.
			string reportingCorePackagePath = System.Linq.Enumerable.FirstOrDefault(Directory.EnumerateFiles(nugetPackagesPath, ReportingCorePackageName + ".*.nupkg"));
			if(reportingCorePackagePath == null)
				return;
			string reportingCorePackageFileName = Path.GetFileNameWithoutExtension(reportingCorePackagePath);
			// For DevExpress.Reporting.Core.1.2.3.nupkg the name without extension is
			// DevExpress.Reporting.Core.1.2.3. Skipping the package name plus its dot leaves
			// 1.2.3.
			string version = reportingCorePackageFileName.Substring(ReportingCorePackageName.Length + 1);
			try {
				vsPackageInstaller.InstallPackage(nugetPackagesPath, projectItem.ContainingProject, ReportingCorePackageName, version, false);
			}
			catch (Exception e) {
				var outputService = new DTEOutputService(projectItem.DTE);
				string message = string.Format("source: {0}\r\nversion: {1}\r\n\r\n{2}", nugetPackagesPath, version, e.ToString());
				outputService.OutputString(message);
			}
		}
		public void RunFinished() {
		}
		void ValidateProject(IServiceProvider serviceProvider) {
			if(ReportProjectHelper.IsNetStandardOrAspNetCoreSupported(serviceProvider))
				return;
			ReportTemplateWizard.ShowMessage(serviceProvider, this, string.Format("A report class cannot be added because the current project targets an inappropriate framework.\r\nTry using the '{0}' template instead.", "DevExpress v18.1 Report Wizard (.NET Framework)"), MessageBoxIcon.Exclamation);
			// Cancelling aborts the template run after the user has seen the message.
			throw new WizardCancelledException();
		}
	}
}
