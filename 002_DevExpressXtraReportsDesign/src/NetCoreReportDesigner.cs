using System;
using DevExpress.XtraReports.UI;

namespace DevExpress.XtraReports.Design {
	/// <summary>
	/// Opens a report of a .NET Standard or .NET Core project in the modal designer.
	/// </summary>
	public static class NetCoreReportDesigner {
		public static void ShowDesigner(IServiceProvider serviceProvider, XtraReport report) {
			using(var form = new XRNetCoreDesignFormEx(serviceProvider)) {
				form.DesignPanel.OpenReport(report);
				form.ShowDialogWithMessageFilter();
			}
		}
	}
}
