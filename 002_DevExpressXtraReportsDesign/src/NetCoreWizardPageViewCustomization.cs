/*
 * Inserts a warning label with a skinned icon into a wizard page's layout, directly after a given
 * layout item. If the owning control already has a handle, the insertion happens at once;
 * otherwise it is deferred to the control's Load event. The icon is rendered from an SVG embedded
 * in this assembly, at the SVG's own width and height.
 */
using System.Drawing;
using System.IO;
using DevExpress.LookAndFeel;
using DevExpress.Utils.Controls;
using DevExpress.Utils.Svg;
using DevExpress.XtraEditors;
using DevExpress.XtraLayout;
using DevExpress.XtraLayout.Customization;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraReports.Design {
	static class NetCoreWizardPageViewCustomization {
		public static void AddWarning(LayoutControlItem layoutItem, string message, XtraUserControl owner) {
			if(owner.IsHandleCreated) {
				AddWarning(layoutItem, message, owner.LookAndFeel);
				return;
			}
			owner.Load += (_, e) => AddWarning(layoutItem, message, owner.LookAndFeel);
		}
		
		static void AddWarning(LayoutControlItem layoutItem, string message, UserLookAndFeel lookAndFeel) {
			LabelControl messageControl = new LabelControl() { 
				Text = message, 
				ImageAlignToText = ImageAlignToText.LeftCenter,
				IndentBetweenImageAndText = 8,
				Appearance = { Image = GetWarningImage(lookAndFeel) },
			};
			LayoutControlItem messageLayoutControlItem = new LayoutControlItem() { 
				Control = messageControl,
				TextVisible = false
			};
			// The drag controller places the new item vertically after layoutItem, inside the same
			// layout.
			new LayoutItemDragController(messageLayoutControlItem, layoutItem, MoveType.Inside, InsertLocation.After, LayoutType.Vertical).DragWildItem();
		}
		static Image GetWarningImage(UserLookAndFeel lookAndFeel) {
			var resourceType = typeof(NetCoreWizardPageViewCustomization);
			// GetManifestResourceStream(Type, string) prefixes the name with this class's
			// namespace, so the resource must sit under that namespace.
			using(Stream svgStream = resourceType.Assembly.GetManifestResourceStream(resourceType, "NetCore.Resources.Warning.svg")) {
				var svgImage = SvgImage.FromStream(svgStream);
				return ImageHelper.CreateImageFromSvgImage(svgImage, new System.Drawing.Size((int)svgImage.Width, (int)svgImage.Height), lookAndFeel);
			}
		}
	}
}
