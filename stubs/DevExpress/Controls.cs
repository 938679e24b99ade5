// Stand-in for the vendor's editors, layout, gallery, SVG and look-and-feel libraries: not the real one.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Xml.Linq;
using DevExpress.LookAndFeel;
using DevExpress.Skins;
using DevExpress.Utils.Svg;
using DevExpress.XtraLayout;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.LookAndFeel {
	public class UserLookAndFeel {
		public Font Font { get; set; }
	}
}

namespace DevExpress.LookAndFeel.DesignService {
	public interface ILookAndFeelService {
		void InitializeRootLookAndFeel(UserLookAndFeel lookAndFeel);
	}
	/// <summary>
	/// Takes Visual Studio's dialog font when its UI service offers one.
	/// </summary>
	public class VSLookAndFeelService : ILookAndFeelService {
		readonly IServiceProvider serviceProvider;
		public VSLookAndFeelService(IServiceProvider serviceProvider) {
			this.serviceProvider = serviceProvider;
		}
		public void InitializeRootLookAndFeel(UserLookAndFeel lookAndFeel) {
			var uiService = (IUIService)serviceProvider.GetService(typeof(IUIService));
			lookAndFeel.Font = uiService?.Styles?["DialogFont"] as Font ?? lookAndFeel.Font;
		}
	}
}

namespace DevExpress.XtraEditors {
	public class XtraUserControl : UserControl {
		public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
	}
	public enum ImageAlignToText { LeftCenter }
	public class AppearanceObject {
		public Image Image { get; set; }
	}
	/// <summary>
	/// A label that draws its image left of the text, both centered vertically.
	/// </summary>
	public class LabelControl : Label {
		public LabelControl() {
			AutoSize = true;
		}
		public ImageAlignToText ImageAlignToText { get; set; }
		public int IndentBetweenImageAndText { get; set; }
		public AppearanceObject Appearance { get; } = new AppearanceObject();
		int TextLeft => Appearance.Image == null ? 0 : Appearance.Image.Width + IndentBetweenImageAndText;
		public override Size GetPreferredSize(Size proposedSize) {
			Size text = TextRenderer.MeasureText(Text, Font);
			return new Size(TextLeft + text.Width, Math.Max(text.Height, Appearance.Image?.Height ?? 0));
		}
		protected override void OnPaint(PaintEventArgs e) {
			if(Appearance.Image != null)
				e.Graphics.DrawImage(Appearance.Image, 0, (Height - Appearance.Image.Height) / 2);
			TextRenderer.DrawText(e.Graphics, Text, Font, new Point(TextLeft, (Height - Font.Height) / 2), ForeColor);
		}
	}
}

namespace DevExpress.XtraLayout {
	public class LayoutControlItem {
		public Control Control { get; set; }
		public bool TextVisible { get; set; }
		internal LayoutControl Owner { get; set; }
	}
	/// <summary>
	/// Lays its items out top to bottom: a control that sizes itself keeps its height, the others
	/// share the rest.
	/// </summary>
	public class LayoutControl : TableLayoutPanel {
		readonly List<LayoutControlItem> items = new List<LayoutControlItem>();
		public LayoutControl() {
			Dock = DockStyle.Fill;
			ColumnCount = 1;
			ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
		}
		internal int IndexOf(LayoutControlItem item) => items.IndexOf(item);
		public void Insert(LayoutControlItem item, int index) {
			item.Owner = this;
			items.Insert(index, item);
			Controls.Clear();
			RowStyles.Clear();
			RowCount = items.Count;
			for(int row = 0; row < items.Count; row++) {
				Control control = items[row].Control;
				control.Dock = DockStyle.Fill;
				RowStyles.Add(control.AutoSize ? new RowStyle(SizeType.AutoSize) : new RowStyle(SizeType.Percent, 100));
				Controls.Add(control, 0, row);
			}
		}
	}
}

namespace DevExpress.XtraLayout.Utils {
	public enum MoveType { Inside }
	public enum InsertLocation { After }
	public enum LayoutType { Vertical }
}

namespace DevExpress.XtraLayout.Customization {
	public class LayoutItemDragController {
		readonly LayoutControlItem item;
		readonly LayoutControlItem target;
		public LayoutItemDragController(LayoutControlItem item, LayoutControlItem target, MoveType moveType, InsertLocation insertLocation, LayoutType layoutType) {
			this.item = item;
			this.target = target;
		}
		/// <summary>
		/// Inserts the item directly below the target, in the target's layout.
		/// </summary>
		public void DragWildItem() {
			target.Owner.Insert(item, target.Owner.IndexOf(target) + 1);
		}
	}
}

namespace DevExpress.Utils.Svg {
	public class SvgImage {
		public double Width { get; private set; }
		public double Height { get; private set; }
		/// <summary>
		/// Reads the width and height of the root svg element.
		/// </summary>
		public static SvgImage FromStream(Stream stream) {
			XElement root = XElement.Load(stream);
			return new SvgImage { Width = (double)root.Attribute("width"), Height = (double)root.Attribute("height") };
		}
	}
}

namespace DevExpress.Utils.Controls {
	public static class ImageHelper {
		/// <summary>
		/// The stand-in draws no SVG shapes: the image is a blank one of the given size.
		/// </summary>
		public static Image CreateImageFromSvgImage(SvgImage svgImage, Size size, UserLookAndFeel lookAndFeel) {
			return new Bitmap(size.Width, size.Height);
		}
	}
}

namespace DevExpress.XtraBars.Ribbon {
	public class GalleryItem {
		public string Caption { get; set; }
		public SvgImage Image { get; set; }
		public object Tag { get; set; }
		public override string ToString() => Caption;
	}
	public class Gallery {
		public SkinPaddingEdges ItemImagePadding { get; set; }
	}
	public class GalleryControl : ListBox {
		public Gallery Gallery { get; } = new Gallery();
	}
}

namespace DevExpress.Skins {
	public class SkinPaddingEdges {
		public int Bottom { get; set; }
		public int Left { get; set; }
		public int Right { get; set; }
		public int Top { get; set; }
	}
}
