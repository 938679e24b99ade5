/*
 * Wizard page views that add a warning label below their main list, saying that some types or
 * assemblies may be missing for .NET Core projects. Each subclass does only one thing: its
 * constructor passes its list's layout item and message to
 * NetCoreWizardPageViewCustomization.AddWarning.
 */
using DevExpress.DataAccess.UI.Wizard.Views;
using DevExpress.XtraEditors;

namespace DevExpress.XtraReports.Design {
	class NetCoreChooseObjectTypePageView : ChooseObjectTypePageView {
		public const string Message = "Not all types can be present in the list because the current project targets .NET Core.";
		public NetCoreChooseObjectTypePageView() {
			NetCoreWizardPageViewCustomization.AddWarning(this.layoutItemTreeList, Message, this);
		}
	}
	class NetCoreChooseEFContextPageView : ChooseEFContextPageView {
		public NetCoreChooseEFContextPageView() {
			NetCoreWizardPageViewCustomization.AddWarning(this.layoutItemContextsList, "Not all types can be present in the list because the current project targets .NET Core.", this);
		}
	}
	class NetCoreChooseObjectAssemblyPageView : ChooseObjectAssemblyPageView {
		public NetCoreChooseObjectAssemblyPageView() {
			NetCoreWizardPageViewCustomization.AddWarning(this.layoutItemGridControl, "Not all assemblies can be present in the list because they target .NET Core.", this);
		}
	}
}
