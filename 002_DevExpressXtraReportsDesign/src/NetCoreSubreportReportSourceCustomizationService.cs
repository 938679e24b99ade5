/*
 * Property filter that hides the ReportSource property of XRSubreport components from property
 * browsers. It does this by replacing the property's descriptor with a copy marked
 * Browsable(false); other components and all events pass through unchanged.
 */
using System;
using System.Collections;
using System.ComponentModel;
using DevExpress.XtraReports.UI;

namespace DevExpress.XtraReports.Design {
	class NetCoreSubreportReportSourceCustomizationService : IPropertyFilterService {
		public void PreFilterEvents(IDictionary events, object component) {
		}
		public void PreFilterProperties(IDictionary properties, object component) {
			if(!(component is XRSubreport))
				return;
			HidePropertyIfPresent(properties, "ReportSource");
		}
		static void HidePropertyIfPresent(IDictionary properties, string propertyName) {
			if(!properties.Contains(propertyName))
				return;
			var originalProperty = (PropertyDescriptor)properties[propertyName];
			// TypeDescriptor.CreateProperty copies the existing descriptor and adds
			// BrowsableAttribute.No, so the property can still be read and set from code.
			PropertyDescriptor newProperty = TypeDescriptor.CreateProperty(originalProperty.ComponentType, originalProperty, BrowsableAttribute.No);
			properties[propertyName] = newProperty;
		}
	}
}
