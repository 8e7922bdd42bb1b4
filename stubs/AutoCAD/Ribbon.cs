// Stand-in for the ribbon classes of Autodesk.Windows (AdWindows). A console host has no ribbon, so
// ComponentManager.Ribbon is null. WPF-typed values (images, orientation) are kept as object so the classes load under Mono.
using System.Collections.ObjectModel;
using System.Windows.Input;

namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        public static RibbonControl Ribbon => null;
    }

    public enum RibbonItemSize { Large = 1 }

    public class RibbonControl
    {
        public Collection<RibbonTab> Tabs { get; } = new Collection<RibbonTab>();
    }

    public class RibbonTab
    {
        public string Title { get; set; }
        public string Id { get; set; }
        public Collection<RibbonPanel> Panels { get; } = new Collection<RibbonPanel>();
    }

    public class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }
    }

    public class RibbonItem
    {
        public string Text { get; set; }
        public string Id { get; set; }
        public bool ShowText { get; set; }
        public bool ShowImage { get; set; }
        public RibbonItemSize Size { get; set; }
        public object Image { get; set; }
        public object LargeImage { get; set; }
    }

    public class RibbonPanelSource : RibbonItem
    {
        public string Title { get; set; }
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();
    }

    public class RibbonButton : RibbonItem
    {
        public object CommandParameter { get; set; }
        public ICommand CommandHandler { get; set; }
        public object Orientation { get; set; }
    }
}
