/*
 * Adapts the report wizard to the IDE: a model that also carries a base report type, a runner that
 * starts on a local choose-report-type page, and a client that registers the project, the service
 * provider and the IDE-specific page and view types in the wizard's container. When the user picks
 * the added Inherited Report gallery item, the local page routes to InheritedReportPage. TypeInfo
 * splits a full type name into namespace and simple name.
 */
using System;
using DevExpress.XtraReports.Wizards;
using DevExpress.XtraReports.Wizards.Native;
using DevExpress.XtraReports.Wizards.Views;
using DevExpress.XtraReports.Wizards.Presenters;
using DevExpress.DataAccess.Wizard.Services;
using DevExpress.Entity.ProjectModel;
using DevExpress.Data.Entity;
using DevExpress.Utils.IoC;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using EnvDTE;
using DevExpress.DataAccess.Wizard;

namespace DevExpress.XtraReports.Design.Wizard {
	class VSXtraReportModel : XtraReportModel {
		public TypeInfo BaseReportType { get; set; }

		public VSXtraReportModel(){}

		public VSXtraReportModel(XtraReportModel model)
			: base(model) { }

		/// <summary>
		/// Returns the derived type with its BaseReportType, so clones stay usable where a
		/// VSXtraReportModel is expected.
		/// </summary>
		public override object Clone() {
			return new VSXtraReportModel(this) { BaseReportType = BaseReportType };
		}
	}

	class VSXtraReportWizardRunner : XtraReportWizardRunner<VSXtraReportModel> {
		public VSXtraReportWizardRunner(UserLookAndFeel lookAndFeel, IWin32Window owner)
			: base(typeof(VSLocalChooseReportTypePage<VSXtraReportModel>), lookAndFeel, owner) { }
	}

	class VXtraReportWizardClient : XtraReportWizardClient<VSXtraReportModel> {
		readonly IServiceProvider serviceProvider;
		readonly Project project;

		static VXtraReportWizardClient() {
			// A static constructor runs once, before the first client is built, so this global
			// handler is added only once and permits every custom assembly load requested by
			// Entity Framework data sources.
			DevExpress.DataAccess.EntityFramework.EFDataSource.BeforeLoadCustomAssemblyGlobal += (sender, args) => args.AllowLoading = true;
		}

		public VXtraReportWizardClient(IConnectionStorageService connectionProvider, ISolutionTypesProvider solutionTypesProvider,
			IConnectionStringsProvider connectionStringsProvider, IParameterService parameterService, IServiceProvider serviceProvider, Project project)
				: base(connectionProvider, parameterService, solutionTypesProvider, connectionStringsProvider) {
			this.serviceProvider = serviceProvider;
			this.project = project;

			PropertyGridServices = serviceProvider;
			// Web projects are offered only the XPO and Excel data source types; other projects
			// get every type.
			DataSourceTypes = (DevExpress.Utils.Design.ProjectHelper.IsWebProject(serviceProvider)) ?
				new DataSourceTypes(new[] { DevExpress.DataAccess.Wizard.Model.DataSourceType.Xpo, DevExpress.DataAccess.Wizard.Model.DataSourceType.Excel }): DataSourceTypes.All;
		}

		public override void RegisterDependencies(IntegrityContainer container) {
			base.RegisterDependencies(container);
			// These instances let the container supply the Project and IServiceProvider
			// constructor arguments, such as the one VSLocalChooseReportTypePage takes.
			container.RegisterInstance(project);
			container.RegisterInstance(serviceProvider);
			
			// Registered after the base registrations, these map the page view interfaces to the
			// IDE-specific views.
			container.RegisterType<VSLocalChooseReportTypePage<VSXtraReportModel>>();
			container.RegisterType<IChooseReportTypePageView, VSChooseReportTypePageView>();
			container.RegisterType<InheritedReportPage<VSXtraReportModel>>();
			container.RegisterType<IInheritedReportPageView, InheritedReportView>();
		}
	}
	class VSLocalChooseReportTypePage<TModel> : ChooseReportTypePage<TModel> where TModel : VSXtraReportModel {
		readonly Project project;
		public VSLocalChooseReportTypePage(IChooseReportTypePageView view, Project project, IConnectionStorageService connectionStorageService,
			IWizardRunnerContext context, ISolutionTypesProvider solutionTypesProvider, DataSourceTypes dataSourceTypes)
				: base(view, connectionStorageService, dataSourceTypes, context, solutionTypesProvider) {
			this.project = project;
		}
		public override System.Type GetNextPageType() {
			// Only the inherited-report choice is redirected; every other choice follows the base
			// page order.
			if(View.ReportType == ReportType.InheritedReport)
				return typeof(InheritedReportPage<TModel>);
			return base.GetNextPageType();
		}
	}
	class VSChooseReportTypePageView : ChooseReportTypePageView, IChooseReportTypePageView {

		protected override void AddGalleryItems(System.Collections.Generic.IList<DevExpress.XtraBars.Ribbon.GalleryItem> list) {
			base.AddGalleryItems(list);
			AddItem(list, "Inherited Report", GetSvgImage("InheritedReport.svg"), ReportType.InheritedReport);
			// Item padding is set to 6 above and 12 below, with none at the sides.
			reportTypeGallery.Gallery.ItemImagePadding = new DevExpress.Skins.SkinPaddingEdges() { Bottom = 12, Left = 0, Right = 0, Top = 6 };
		}
	}
	class TypeInfo {
		public TypeInfo(string fullName) {
			FullName = fullName;
			// "A.B.Report1" gives Name "Report1" and NameSpace "A.B"; a name with no dot, such as
			// "Report1", keeps the whole string as Name and an empty NameSpace.
			int index = fullName.LastIndexOf(".");
			Name = index >= 0 ? fullName.Substring(index + 1) : fullName;
			NameSpace = index >= 0 ? fullName.Substring(0, index) : string.Empty;
		}
		public string FullName { get; private set; }
		public string Name { get; private set; }
		public string NameSpace { get; private set; }
		/// <summary>
		/// The constructor leaves the location and assembly unset.
		/// </summary>
		public string AssemblyLocation { get; set; }
		public System.Reflection.Assembly Assembly { get; set; }
	}
}
