/*
 * Adds a wizard page for picking an existing report class to derive the new report from. Begin
 * fills the view with the XtraReport subclasses of the project's output assembly. Commit copies
 * the view's selection into the model as a TypeInfo that carries the assembly and its location.
 * InheritedReportView is the WinForms view: a list box of types shown by full name, with the first
 * entry preselected.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data.WizardFramework;
using DevExpress.XtraEditors;
using DevExpress.XtraReports.UI;
using EnvDTE;

namespace DevExpress.XtraReports.Design.Wizard {
	interface IInheritedReportPageView {
		void Initialize(IEnumerable<Type> reportTypes);
		Type SelectedReportType { get; }
	}
	/// <summary>
	/// Offers the report classes of the project's output assembly; the chosen one becomes the
	/// model's BaseReportType.
	/// </summary>
	class InheritedReportPage<TModel> : WizardPageBase<IInheritedReportPageView, TModel> where TModel : VSXtraReportModel {
		readonly Project project;
		public InheritedReportPage(IInheritedReportPageView view, Project project)
			: base(view) {
			this.project = project;
		}
		public override void Begin() {
			// IsSubclassOf accepts indirect subclasses but not XtraReport itself.
			View.Initialize(GetProjectTypes().Where(type => type.IsSubclassOf(typeof(XtraReport))));
		}
		public override void Commit() {
			Type baseType = View.SelectedReportType;
			// With nothing selected, for example when the list is empty, BaseReportType is null,
			// and ReportTemplateWizard then falls back to XtraReport.
			Model.BaseReportType = baseType == null ? null : new TypeInfo(baseType.FullName) { Assembly = baseType.Assembly, AssemblyLocation = baseType.Assembly.Location };
		}
		/// <summary>
		/// Loads the assembly named after the project's output file, as the wizard customization
		/// service does. Any failure gives no types.
		/// </summary>
		IEnumerable<Type> GetProjectTypes() {
			try {
				string path = (string)project.Properties.Item("OutputFileName").Value;
				// Only the simple name is passed, so bin\Project.dll becomes Project; the load
				// succeeds only if the runtime can resolve that name, for example through an
				// AssemblyResolve handler such as the example program's.
				return System.Reflection.Assembly.Load(Path.GetFileNameWithoutExtension(path)).GetTypes();
			} catch {
				return Type.EmptyTypes;
			}
		}
	}
	class InheritedReportView : XtraUserControl, IInheritedReportPageView {
		readonly ListBox reportList = new ListBox { Dock = DockStyle.Fill, DisplayMember = "FullName" };
		public InheritedReportView() {
			Controls.Add(reportList);
			Controls.Add(new Label { Text = "Choose the report to inherit from:", Dock = DockStyle.Top });
		}
		public void Initialize(IEnumerable<Type> reportTypes) {
			reportList.Items.Clear();
			// ToArray<object> is needed because AddRange takes an object array, not a sequence of
			// types.
			reportList.Items.AddRange(reportTypes.ToArray<object>());
			if(reportList.Items.Count > 0)
				reportList.SelectedIndex = 0;
		}
		public Type SelectedReportType {
			// Null when nothing is selected.
			get { return (Type)reportList.SelectedItem; }
		}
	}
}
