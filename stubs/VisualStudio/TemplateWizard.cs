// Stand-in for Visual Studio's template wizard interface: not the real one.
using System;
using System.Collections.Generic;
using EnvDTE;

namespace Microsoft.VisualStudio.TemplateWizard {
	public interface IWizard {
		void RunStarted(object automationObject, Dictionary<string, string> replacementsDictionary, WizardRunKind runKind, object[] customParams);
		void ProjectFinishedGenerating(Project project);
		void ProjectItemFinishedGenerating(ProjectItem projectItem);
		bool ShouldAddProjectItem(string filePath);
		void BeforeOpeningFile(ProjectItem projectItem);
		void RunFinished();
	}
	public enum WizardRunKind { AsNewProject = 1, AsNewItem = 2, AsMultiProject = 3 }
	/// <summary>
	/// Only these two constructors here; the real class also takes an inner exception.
	/// </summary>
	public class WizardCancelledException : Exception {
		public WizardCancelledException() : base("The wizard was cancelled.") { }
		public WizardCancelledException(string message) : base(message) { }
	}
}
