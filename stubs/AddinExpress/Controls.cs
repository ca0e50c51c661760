// Stand-in for Add-in Express: the command bar, context menu and ribbon controls an add-in module
// declares. They hold the properties the designer code sets and raise Click / OnClick when clicked.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AddinExpress.MSO
{
    /// <summary>
    /// Each enum holds only the members the add-in uses; the Add-in Express enums also list other
    /// hosts such as Word and Outlook, other ribbons, and the caption-only and icon-only button
    /// styles.
    /// </summary>
    public enum ADXOfficeHostApp { ohaExcel = 1 }
    public enum ADXRibbons { msrExcelWorkbook = 1 }
    public enum ADXMsoButtonStyle { adxMsoButtonAutomatic, adxMsoButtonIconAndCaption }
    public enum ADXRibbonXControlSize { adxRibbonXControlSizeRegular, adxRibbonXControlSizeLarge }

    public delegate void ADXClickEventHandler(object sender);
    public delegate void ADXRibbonOnActionEventHandler(object sender, IRibbonControl control, bool pressed);

    /// <summary>The ribbon control an OnClick handler receives.</summary>
    public interface IRibbonControl
    {
        /// <summary>
        /// Only Id is given here; the Add-in Express interface also has Context and Tag.
        /// </summary>
        string Id { get; }
    }

    /// <summary>What every control holds; a control can be clicked while it and all its parents are enabled and visible.</summary>
    public class ADXControl : Component
    {
        public ADXControl(IContainer container) { container?.Add(this); }

        public string Caption { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public ADXControl Parent { get; internal set; }

        internal bool CanBeClicked => Enabled && Visible && (Parent == null || Parent.CanBeClicked);
    }

    /// <summary>A control's child controls; adding one makes this control its parent.</summary>
    public class ADXControlCollection<T> : Collection<T> where T : ADXControl
    {
        readonly ADXControl owner;
        internal ADXControlCollection(ADXControl owner) { this.owner = owner; }

        protected override void InsertItem(int index, T item)
        {
            item.Parent = owner;
            base.InsertItem(index, item);
        }
    }

    // Command bars (toolbar and cell context menu)

    public class ADXCommandBar : ADXControl
    {
        public ADXCommandBar(IContainer container) : base(container) { Controls = new ADXControlCollection<ADXCommandBarControl>(this); }

        public string CommandBarName { get; set; }
        public string CommandBarTag { get; set; }
        public int UpdateCounter { get; set; }
        public ADXControlCollection<ADXCommandBarControl> Controls { get; }
    }

    public class ADXContextMenu : ADXCommandBar
    {
        public ADXContextMenu(IContainer container) : base(container) { }

        public bool Temporary { get; set; }
        public ADXOfficeHostApp SupportedApp { get; set; }
        public ADXOfficeHostApp SupportedApps { get; set; }
    }

    public class ADXCommandBarControl : ADXControl
    {
        public ADXCommandBarControl(IContainer container) : base(container) { }

        public string ControlTag { get; set; }
        public bool Temporary { get; set; }
        public int UpdateCounter { get; set; }
    }

    public class ADXCommandBarButton : ADXCommandBarControl
    {
        public ADXCommandBarButton(IContainer container) : base(container) { }

        public event ADXClickEventHandler Click;

        public ImageList ImageList { get; set; }
        public int Image { get; set; } = -1;
        public Color ImageTransparentColor { get; set; }
        public ADXMsoButtonStyle Style { get; set; }

        internal void RaiseClick() => Click?.Invoke(this);
    }

    public class ADXCommandBarPopup : ADXCommandBarControl
    {
        public ADXCommandBarPopup(IContainer container) : base(container) { Controls = new ADXControlCollection<ADXCommandBarControl>(this); }

        public int BeforeID { get; set; }
        public ADXControlCollection<ADXCommandBarControl> Controls { get; }
    }

    // Ribbon

    public class ADXRibbonControl : ADXControl, IRibbonControl
    {
        public ADXRibbonControl(IContainer container) : base(container) { }

        public string Id { get; set; }
        public ADXRibbons Ribbons { get; set; }
        public ImageList ImageList { get; set; }
        public int Image { get; set; } = -1;
        public Color ImageTransparentColor { get; set; }
    }

    public class ADXRibbonTab : ADXRibbonControl
    {
        public ADXRibbonTab(IContainer container) : base(container) { Controls = new ADXControlCollection<ADXRibbonControl>(this); }

        public ADXControlCollection<ADXRibbonControl> Controls { get; }
    }

    public class ADXRibbonGroup : ADXRibbonControl
    {
        public ADXRibbonGroup(IContainer container) : base(container) { Controls = new ADXControlCollection<ADXRibbonControl>(this); }

        public ADXControlCollection<ADXRibbonControl> Controls { get; }
    }

    public class ADXRibbonMenu : ADXRibbonControl
    {
        public ADXRibbonMenu(IContainer container) : base(container) { Controls = new ADXControlCollection<ADXRibbonControl>(this); }

        public ADXControlCollection<ADXRibbonControl> Controls { get; }
    }

    public class ADXRibbonButton : ADXRibbonControl
    {
        public ADXRibbonButton(IContainer container) : base(container) { }

        public event ADXRibbonOnActionEventHandler OnClick;

        public ADXRibbonXControlSize Size { get; set; }

        internal void RaiseOnClick() => OnClick?.Invoke(this, this, false);
    }

    /// <summary>The module's link to Excel's application events; the add-in handles none of them.</summary>
    public class ADXExcelAppEvents : Component
    {
        /// <summary>
        /// The constructor only joins the container and no events are declared, unlike Add-in
        /// Express, whose component raises Excel's application events such as workbook and sheet
        /// changes.
        /// </summary>
        public ADXExcelAppEvents(IContainer container) { container?.Add(this); }
    }
}
