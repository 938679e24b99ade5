/*
 * Runs the report template wizard from a test as a new-item run named "Report1" with no custom
 * parameters. When the base wizard calls OnCustomize, the subclass wraps the customization in a
 * service provider and hands it to the test's callback.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualStudio.TemplateWizard;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.Data.WizardFramework;
using DevExpress.XtraReports.Design.Wizard;

namespace DevExpress.XtraReports.Design.Tests {
	public class ReportTemplateWizardRunner {
		public void RunStarted(object automationObject, Action<IServiceProvider> callback) {
			var wizard = new TestReportTemplateWizard(callback);
			var replacementsDictionary = new Dictionary<string, string>() { 
				{"$rootname$", "Report1"}
			};
			const WizardRunKind runKind = WizardRunKind.AsNewItem;
			var customParams = new object[0];
			wizard.RunStarted(automationObject, replacementsDictionary, runKind, customParams);
		}
	}
	class TestReportTemplateWizard : ReportTemplateWizard {
		Action<IServiceProvider> callback;
		public TestReportTemplateWizard(Action<IServiceProvider> callback) {
			this.callback = callback;
		}
		protected override void OnCustomize(IWizardCustomization<VSXtraReportModel> customization) {
			// The test sees wizard services only through this wrapper, so it can resolve them
			// while the wizard is still being customized.
			callback(new WizardCustomizationToServiceProvider<VSXtraReportModel>(customization));
		}
	}
	class WizardCustomizationToServiceProvider<T> : IServiceProvider where T : IWizardModel {
		IWizardCustomization<T> customization;
		public WizardCustomizationToServiceProvider(IWizardCustomization<T> customization) {
			this.customization = customization;
		}
		object IServiceProvider.GetService(Type serviceType) {
			// Every service request goes to the customization's Resolve.
			return customization.Resolve(serviceType);
		}
	}
}
