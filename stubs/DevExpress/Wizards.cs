// Stand-in for the vendor's wizard libraries (container, wizard runner, report and data source wizard pages): not the real one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.Data.Entity;
using DevExpress.Data.WizardFramework;
using DevExpress.DataAccess.Sql;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.DataAccess.Wizard;
using DevExpress.DataAccess.Wizard.Model;
using DevExpress.DataAccess.Wizard.Services;
using DevExpress.DataAccess.Wizard.Views;
using DevExpress.Entity.ProjectModel;
using DevExpress.LookAndFeel;
using DevExpress.Utils.IoC;
using DevExpress.Utils.Svg;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using DevExpress.XtraLayout;
using DevExpress.XtraReports.Wizards;
using DevExpress.XtraReports.Wizards.Views;

namespace DevExpress.Utils.IoC {
	/// <summary>
	/// Imitates the wizard libraries: IntegrityContainer builds objects by their registered
	/// factories or their widest constructor, and WizardRunner resolves page after page from it,
	/// handing each the shared model, committing on Next and returning the model on Finish or null
	/// on Cancel. Report and data source pages fill list views from injected services and write
	/// choices into XtraReportModel, and the report wizard runner lets a client register parts and
	/// a customization change them before the run.
	/// </summary>
	public class IntegrityContainer {
		readonly Dictionary<Type, Func<object>> registrations = new Dictionary<Type, Func<object>>();
		public void RegisterInstance<T>(T instance) {
			registrations[typeof(T)] = () => instance;
		}
		public void RegisterType<T>() {
			RegisterType<T, T>();
		}
		public void RegisterType<TService, TImplementation>() where TImplementation : TService {
			registrations[typeof(TService)] = () => Create(typeof(TImplementation));
		}
		/// <summary>
		/// An unregistered class is built as well; an unregistered interface gives null.
		/// </summary>
		public object Resolve(Type type) {
			if(registrations.TryGetValue(type, out Func<object> create))
				return create();
			return type.IsAbstract ? null : Create(type);
		}
		object Create(Type type) {
			ConstructorInfo constructor = type.GetConstructors().OrderByDescending(c => c.GetParameters().Length).First();
			return constructor.Invoke(constructor.GetParameters().Select(parameter => Resolve(parameter.ParameterType)).ToArray());
		}
	}
}

namespace DevExpress.Data.WizardFramework {
	public interface IWizardModel { }
	public interface IWizardPage<TModel> {
		object PageView { get; }
		TModel Model { set; }
		void Begin();
		void Commit();
		Type GetNextPageType();
	}
	public abstract class WizardPageBase<TView, TModel> : IWizardPage<TModel> {
		protected WizardPageBase(TView view) {
			View = view;
		}
		public TView View { get; }
		object IWizardPage<TModel>.PageView => View;
		public TModel Model { get; set; }
		public virtual void Begin() { }
		public virtual void Commit() { }
		public virtual Type GetNextPageType() => null;
	}
	public static class WizardRunner {
		/// <summary>
		/// Shows the start page, then each page that the current one names as next; the last page
		/// finishes with the model. Cancel gives null.
		/// </summary>
		public static TModel Run<TModel>(IntegrityContainer container, Type startPage, TModel model, string title, UserLookAndFeel lookAndFeel, IWin32Window owner) where TModel : class {
			using(var form = new WizardForm { Text = title }) {
				form.Font = lookAndFeel?.Font ?? form.Font;
				container.RegisterInstance<IWizardRunnerContext>(form);
				IWizardPage<TModel> page = null;
				void Show(Type pageType) {
					page = (IWizardPage<TModel>)container.Resolve(pageType);
					page.Model = model;
					page.Begin();
					form.ShowView((Control)page.PageView);
				}
				Show(startPage);
				form.Next.Click += (sender, e) => {
					page.Commit();
					Type next = page.GetNextPageType();
					if(next == null)
						form.DialogResult = DialogResult.OK;
					else
						Show(next);
				};
				EventHandler idle = (sender, e) => form.Next.Text = page.GetNextPageType() == null ? "Finish" : "Next";
				Application.Idle += idle;
				try {
					return form.ShowDialog(owner) == DialogResult.OK ? model : null;
				} finally {
					Application.Idle -= idle;
				}
			}
		}
	}
	class WizardForm : Form, IWizardRunnerContext {
		readonly Panel pageHost = new Panel { Dock = DockStyle.Fill };
		public readonly Button Next = new Button { Text = "Next", Dock = DockStyle.Right };
		public WizardForm() {
			var cancel = new Button { Text = "Cancel", Dock = DockStyle.Right, DialogResult = DialogResult.Cancel };
			var buttons = new Panel { Dock = DockStyle.Bottom, Height = 32, Padding = new Padding(4) };
			buttons.Controls.Add(Next);
			buttons.Controls.Add(cancel);
			Controls.Add(pageHost);
			Controls.Add(buttons);
			CancelButton = cancel;
			Size = new Size(560, 420);
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
		}
		public void ShowView(Control view) {
			view.Dock = DockStyle.Fill;
			pageHost.Controls.Clear();
			pageHost.Controls.Add(view);
		}
	}
}

namespace DevExpress.DataAccess.UI.Wizard {
	public interface IWizardCustomization<TModel> where TModel : IWizardModel {
		void RegisterType<TService, TImplementation>() where TImplementation : TService;
		void RegisterPageView<TView, TImplementation>() where TImplementation : TView;
		void RegisterInstance<T>(T instance);
		object Resolve(Type type);
	}
	class WizardCustomization<TModel> : IWizardCustomization<TModel> where TModel : IWizardModel {
		readonly IntegrityContainer container;
		public WizardCustomization(IntegrityContainer container) {
			this.container = container;
		}
		public void RegisterType<TService, TImplementation>() where TImplementation : TService => container.RegisterType<TService, TImplementation>();
		public void RegisterPageView<TView, TImplementation>() where TImplementation : TView => container.RegisterType<TView, TImplementation>();
		public void RegisterInstance<T>(T instance) => container.RegisterInstance(instance);
		public object Resolve(Type type) => container.Resolve(type);
	}
	public class ChooseObjectAssemblyPage<TModel> : WizardPageBase<IChooseObjectAssemblyPageView, TModel> where TModel : XtraReportModel {
		readonly ISolutionTypesProvider solutionTypesProvider;
		public ChooseObjectAssemblyPage(IChooseObjectAssemblyPageView view, ISolutionTypesProvider solutionTypesProvider) : base(view) {
			this.solutionTypesProvider = solutionTypesProvider;
		}
		public override void Begin() => View.Fill(solutionTypesProvider.GetTypes().Select(type => type.Assembly).Distinct());
		public override void Commit() => Model.ObjectAssembly = (Assembly)View.Selected;
		public override Type GetNextPageType() => typeof(ChooseObjectTypePage<TModel>);
	}
	public class ChooseObjectTypePage<TModel> : WizardPageBase<IChooseObjectTypePageView, TModel> where TModel : XtraReportModel {
		readonly ISolutionTypesProvider solutionTypesProvider;
		public ChooseObjectTypePage(IChooseObjectTypePageView view, ISolutionTypesProvider solutionTypesProvider) : base(view) {
			this.solutionTypesProvider = solutionTypesProvider;
		}
		public override void Begin() => View.Fill(solutionTypesProvider.GetTypes().Where(type => type.Assembly == Model.ObjectAssembly));
		public override void Commit() => Model.ObjectType = (Type)View.Selected;
	}
	public class ChooseDataSourceTypePage<TModel> : WizardPageBase<IListPageView, TModel> where TModel : XtraReportModel {
		public ChooseDataSourceTypePage(IListPageView view) : base(view) { }
		public override void Begin() => View.Fill(new[] { "Object", "Database" });
		public override Type GetNextPageType() => (string)View.Selected == "Database" ? typeof(ChooseConnectionPage<TModel>) : typeof(ChooseObjectAssemblyPage<TModel>);
	}
	public class ChooseConnectionPage<TModel> : WizardPageBase<IListPageView, TModel> where TModel : XtraReportModel {
		readonly IConnectionStorageService connectionStorageService;
		public ChooseConnectionPage(IListPageView view, IConnectionStorageService connectionStorageService) : base(view) {
			this.connectionStorageService = connectionStorageService;
		}
		public override void Begin() => View.Fill(connectionStorageService.GetConnections().Select(connection => connection.Name));
		public override void Commit() => Model.DataConnection = connectionStorageService.GetConnections().FirstOrDefault(connection => connection.Name == (string)View.Selected);
	}
}

namespace DevExpress.DataAccess.Wizard {
	public interface IWizardRunnerContext { }
	public class DataSourceTypes : List<DataSourceType> {
		public DataSourceTypes(IEnumerable<DataSourceType> types) : base(types) { }
		public static DataSourceTypes All => new DataSourceTypes((DataSourceType[])Enum.GetValues(typeof(DataSourceType)));
	}
}

namespace DevExpress.DataAccess.Wizard.Model {
	public enum DataSourceType { Sql, Object, EntityFramework, Xpo, Excel }
	public interface IDataSourceModel { }
}

namespace DevExpress.DataAccess.Wizard.Views {
	public interface IListPageView {
		void Fill(IEnumerable items);
		object Selected { get; }
	}
	public interface IChooseObjectAssemblyPageView : IListPageView { }
	public interface IChooseObjectTypePageView : IListPageView { }
	public interface IChooseEFContextPageView : IListPageView { }
}

namespace DevExpress.DataAccess.UI.Wizard.Views {
	public class ListPageView : XtraUserControl, IListPageView {
		readonly ListBox list = new ListBox { DisplayMember = "FullName" };
		protected readonly LayoutControlItem listItem;
		public ListPageView() {
			listItem = new LayoutControlItem { Control = list };
			var layout = new LayoutControl();
			layout.Insert(listItem, 0);
			Controls.Add(layout);
		}
		public void Fill(IEnumerable items) {
			list.Items.Clear();
			list.Items.AddRange(items.Cast<object>().ToArray());
			if(list.Items.Count > 0)
				list.SelectedIndex = 0;
		}
		public object Selected => list.SelectedItem;
	}
	public class ChooseObjectAssemblyPageView : ListPageView, IChooseObjectAssemblyPageView {
		protected LayoutControlItem layoutItemGridControl => listItem;
	}
	public class ChooseObjectTypePageView : ListPageView, IChooseObjectTypePageView {
		protected LayoutControlItem layoutItemTreeList => listItem;
	}
	public class ChooseEFContextPageView : ListPageView, IChooseEFContextPageView {
		protected LayoutControlItem layoutItemContextsList => listItem;
	}
}

namespace DevExpress.XtraReports.Wizards {
	public enum ReportType { Empty, InheritedReport }
	public class XtraReportModel : IWizardModel, IDataSourceModel {
		public XtraReportModel() { }
		public XtraReportModel(XtraReportModel model) {
			ReportType = model.ReportType;
			ObjectAssembly = model.ObjectAssembly;
			ObjectType = model.ObjectType;
			DataConnection = model.DataConnection;
		}
		public ReportType ReportType { get; set; }
		public Assembly ObjectAssembly { get; set; }
		public Type ObjectType { get; set; }
		public SqlDataConnection DataConnection { get; set; }
		public virtual object Clone() => new XtraReportModel(this);
	}
	public interface IWizardCustomizationService {
		void CustomizeDataSourceWizard(IWizardCustomization<XtraReportModel> tool);
		bool TryCreateDataSource(IDataSourceModel model, out object dataSource, out string dataMember);
	}
}

namespace DevExpress.XtraReports.Wizards.Native {
	public class XtraReportWizardRunner<TModel> where TModel : XtraReportModel, new() {
		readonly Type startPage;
		readonly UserLookAndFeel lookAndFeel;
		readonly IWin32Window owner;
		public XtraReportWizardRunner(Type startPage, UserLookAndFeel lookAndFeel, IWin32Window owner) {
			this.startPage = startPage;
			this.lookAndFeel = lookAndFeel;
			this.owner = owner;
		}
		/// <summary>
		/// The client registers the wizard's parts, then the customization may change them; a
		/// finished wizard gives a clone of the model it worked on.
		/// </summary>
		public TModel Run(XtraReportWizardClient<TModel> client, Action<IWizardCustomization<TModel>> customize) {
			var container = new IntegrityContainer();
			client.RegisterDependencies(container);
			customize(new WizardCustomization<TModel>(container));
			return (TModel)WizardRunner.Run(container, startPage, new TModel(), "Report Wizard", lookAndFeel, owner)?.Clone();
		}
	}
	public class XtraReportWizardClient<TModel> where TModel : XtraReportModel {
		readonly IConnectionStorageService connectionStorageService;
		readonly IParameterService parameterService;
		readonly ISolutionTypesProvider solutionTypesProvider;
		readonly IConnectionStringsProvider connectionStringsProvider;
		public XtraReportWizardClient(IConnectionStorageService connectionStorageService, IParameterService parameterService, ISolutionTypesProvider solutionTypesProvider, IConnectionStringsProvider connectionStringsProvider) {
			this.connectionStorageService = connectionStorageService;
			this.parameterService = parameterService;
			this.solutionTypesProvider = solutionTypesProvider;
			this.connectionStringsProvider = connectionStringsProvider;
		}
		public IServiceProvider PropertyGridServices { get; set; }
		public DataSourceTypes DataSourceTypes { get; set; } = DataSourceTypes.All;
		public virtual void RegisterDependencies(IntegrityContainer container) {
			container.RegisterInstance(connectionStorageService);
			container.RegisterInstance(parameterService);
			container.RegisterInstance(solutionTypesProvider);
			container.RegisterInstance(connectionStringsProvider);
			container.RegisterInstance(DataSourceTypes);
			container.RegisterType<IChooseReportTypePageView, ChooseReportTypePageView>();
		}
	}
}

namespace DevExpress.XtraReports.Wizards.Views {
	public interface IChooseReportTypePageView {
		ReportType ReportType { get; }
	}
	public class ChooseReportTypePageView : XtraUserControl, IChooseReportTypePageView {
		protected readonly GalleryControl reportTypeGallery = new GalleryControl { Dock = DockStyle.Fill };
		public ChooseReportTypePageView() {
			var items = new List<GalleryItem>();
			AddGalleryItems(items);
			reportTypeGallery.Items.AddRange(items.ToArray());
			reportTypeGallery.SelectedIndex = 0;
			Controls.Add(reportTypeGallery);
		}
		public ReportType ReportType => (ReportType)((GalleryItem)reportTypeGallery.SelectedItem).Tag;
		/// <summary>
		/// Only an empty report is offered here, while the real report wizard's gallery also offers
		/// other report types.
		/// </summary>
		protected virtual void AddGalleryItems(IList<GalleryItem> list) {
			AddItem(list, "Empty Report", null, ReportType.Empty);
		}
		protected void AddItem(IList<GalleryItem> list, string caption, SvgImage image, object tag) {
			list.Add(new GalleryItem { Caption = caption, Image = image, Tag = tag });
		}
		/// <summary>
		/// Reads the named SVG from the resources of the view's own assembly.
		/// </summary>
		protected SvgImage GetSvgImage(string name) {
			Assembly assembly = GetType().Assembly;
			using(Stream stream = assembly.GetManifestResourceStream(assembly.GetManifestResourceNames().First(resource => resource.EndsWith("." + name))))
				return SvgImage.FromStream(stream);
		}
	}
}

namespace DevExpress.XtraReports.Wizards.Presenters {
	public class ChooseReportTypePage<TModel> : WizardPageBase<IChooseReportTypePageView, TModel> where TModel : XtraReportModel {
		/// <summary>
		/// Every argument but the view is ignored here and no next page is named, so a wizard
		/// started on this page finishes on it, whereas the real report wizard goes on past report
		/// type selection for data-bound reports.
		/// </summary>
		public ChooseReportTypePage(IChooseReportTypePageView view, IConnectionStorageService connectionStorageService, DataSourceTypes dataSourceTypes, IWizardRunnerContext context, ISolutionTypesProvider solutionTypesProvider)
			: base(view) { }
		public override void Commit() => Model.ReportType = View.ReportType;
	}
}
