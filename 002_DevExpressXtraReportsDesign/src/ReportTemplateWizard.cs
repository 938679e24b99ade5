/*
 * Implements Visual Studio's template wizard for a new report item. RunStarted wraps the
 * automation object in a service provider, applies Visual Studio's look-and-feel, builds a wizard
 * client from the project's connection storage, solution types and config-file connection strings,
 * and runs the report wizard modally over Visual Studio's dialog owner. A null model means the
 * user cancelled: RunStarted then throws WizardCancelledException so that no item is added.
 * Otherwise it writes the base type into the replacements that the template expands. The other
 * IWizard members do nothing, and ShouldAddProjectItem accepts every path.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DevExpress.Data.Utils;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.Design.Entity;
using DevExpress.LookAndFeel;
using DevExpress.LookAndFeel.DesignService;
using DevExpress.XtraReports.Design.Wizard;
using DevExpress.XtraReports.UI;
using DevExpress.XtraReports.Wizards;
using EnvDTE;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.TemplateWizard;

namespace DevExpress.XtraReports.Design {
	/// <summary>
	/// Runs the report wizard for a new report item. The item template derives the new report from
	/// $basereporttype$: the chosen base report, or XtraReport.
	/// </summary>
	class ReportTemplateWizard : IWizard {
		/// <summary>
		/// Titles the box with the repx template's name only when the caller is a
		/// RepxTemplateWizard; any other wizard gets an empty title. Without a UI service the box
		/// has no owner window.
		/// </summary>
		public static void ShowMessage(IServiceProvider serviceProvider, IWizard wizard, string message, MessageBoxIcon icon) {
			var uiService = serviceProvider.GetService<IUIService>();
			IWin32Window owner = uiService != null ? uiService.GetDialogOwnerWindow() : null;
			MessageBox.Show(owner, message, wizard is RepxTemplateWizard ? RepxTemplateWizard.TemplateName : string.Empty, MessageBoxButtons.OK, icon);
		}
		public void RunStarted(object automationObject, Dictionary<string, string> replacementsDictionary, WizardRunKind runKind, object[] customParams) {
			// automationObject must implement the OLE IServiceProvider, or this cast throws
			// InvalidCastException before any UI is shown.
			var serviceProvider = new ServiceProvider((Microsoft.VisualStudio.OLE.Interop.IServiceProvider)automationObject);
			var uiService = serviceProvider.GetService<IUIService>();
			var lookAndFeel = new UserLookAndFeel();
			new VSLookAndFeelService(serviceProvider).InitializeRootLookAndFeel(lookAndFeel);
			var client = new VXtraReportWizardClient(new NetCoreConnectionStorageService(serviceProvider), new DTESolutionTypesProvider(),
				new NetCoreConnectionStringsProvider(serviceProvider), null, serviceProvider, ReportProjectHelper.GetActiveProject(serviceProvider));
			var runner = new VSXtraReportWizardRunner(lookAndFeel, uiService != null ? uiService.GetDialogOwnerWindow() : null);
			VSXtraReportModel model = runner.Run(client, OnCustomize);
			if(model == null)
				throw new WizardCancelledException();
			// For example, ReportType InheritedReport with InvoiceReport chosen gives
			// InvoiceReport's full name. Any other report type, or an inherited report with no
			// base chosen, gives XtraReport's full name.
			replacementsDictionary["$basereporttype$"] = model.ReportType == ReportType.InheritedReport && model.BaseReportType != null ?
				model.BaseReportType.FullName : typeof(XtraReport).FullName;
		}
		/// <summary>
		/// The runner calls this hook with the wizard's customization; the empty body adds nothing,
		/// and a subclass may override it to register its own types or page views.
		/// </summary>
		protected virtual void OnCustomize(IWizardCustomization<VSXtraReportModel> customization) {
		}
		public void ProjectFinishedGenerating(Project project) {
		}
		public void ProjectItemFinishedGenerating(ProjectItem projectItem) {
		}
		public bool ShouldAddProjectItem(string filePath) {
			return true;
		}
		public void BeforeOpeningFile(ProjectItem projectItem) {
		}
		public void RunFinished() {
		}
	}
}
