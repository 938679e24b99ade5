/*
 * Customizes the data source and report wizards for projects that target .NET Standard or .NET
 * Core. Both Customize methods call RegisterTypes. That method always registers a DTE-based type
 * provider. For supported projects it also swaps in the warning page views. When the project's
 * output assembly was loaded, it additionally registers a provider instance that lists that
 * assembly's types. The assembly is looked up once, in the constructor. TryCreateDataSource and
 * TryCreateReport both return false and produce null outputs.
 */
using System;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Entity;
using DevExpress.DataAccess.Native;
using DevExpress.DataAccess.Wizard.Model;
using DevExpress.DataAccess.Wizard.Services;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.DataAccess.Wizard.Views;
using DevExpress.Design.Entity;
using DevExpress.Entity.ProjectModel;
using DevExpress.XtraReports.Wizards;

namespace DevExpress.XtraReports.Design {
	class NetCoreWizardCustomizationService : IWizardCustomizationService {
		readonly IServiceProvider serviceProvider;
		readonly Assembly activeProjectAssembly;
		public NetCoreWizardCustomizationService(IServiceProvider serviceProvider) {
			this.serviceProvider = serviceProvider;
			// Resolved once per service instance; a null result skips the runtime type provider in
			// RegisterTypes.
			this.activeProjectAssembly = FindActiveProjectAssembly(serviceProvider);
		}
		public void CustomizeDataSourceWizard(DevExpress.DataAccess.UI.Wizard.IWizardCustomization<XtraReportModel> tool) {
			RegisterTypes(tool); 
		}
		public void CustomizeReportWizard(DevExpress.DataAccess.UI.Wizard.IWizardCustomization<XtraReportModel> tool) {
			RegisterTypes(tool); 
		}
		void RegisterTypes(IWizardCustomization<XtraReportModel> tool) {
			tool.RegisterType<ISolutionTypesProvider, DTESolutionTypesProvider>();
			var project = ReportProjectHelper.GetActiveProject(serviceProvider);
			if(ReportProjectHelper.IsNetStandardOrNetCoreAppSupported(project)) {
				tool.RegisterPageView<IChooseObjectTypePageView, NetCoreChooseObjectTypePageView>();
				tool.RegisterPageView<IChooseEFContextPageView, NetCoreChooseEFContextPageView>();
				tool.RegisterPageView<IChooseObjectAssemblyPageView, NetCoreChooseObjectAssemblyPageView>();
				if(activeProjectAssembly != null) {
					System.Collections.Generic.IEnumerable<Type> types = null;
					try {
						types = activeProjectAssembly.GetTypes();
					}
					catch(ReflectionTypeLoadException) {
						types = System.Linq.Enumerable.Empty<Type>();
					}
					// The lambda returns the sequence captured above, so the assembly is scanned
					// once per RegisterTypes call.
					tool.RegisterInstance<ISolutionTypesProvider>(new RuntimeSolutionTypesProvider(() => types));
				}
			}
		}
		public bool TryCreateDataSource(IDataSourceModel model, out object dataSource, out string dataMember) {
			dataSource = null;
			dataMember = null;
			return false;
		}
		public bool TryCreateReport(IDesignerHost designerHost, XtraReportModel model, object dataSource, string dataMember) {
			return false;
		}
		static Assembly FindActiveProjectAssembly(IServiceProvider serviceProvider) {
			var activeProject = ReportProjectHelper.GetActiveProject(serviceProvider);
			try {
				// Any failure yields null. Examples are no active project, a missing
				// OutputFileName property, or an assembly that cannot be loaded by its file name.
				string path = (string)activeProject.Properties.Item("OutputFileName").Value;
				string assemblyName = Path.GetFileNameWithoutExtension(path);
				return Assembly.Load(assemblyName);
			}
			catch {
				return null;
			}
		}
	}
}
