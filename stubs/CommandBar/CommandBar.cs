// Stand-in for the Reflector.UserInterface command bar library that SafePass builds its menu bar,
// toolbar and grid context menu with. It holds only the members SafePass calls and draws them with
// the Windows Forms ToolStrip and ContextMenu controls. One item may stand in several places: each
// place shows its own view of it, and every view follows the item's Text, Image and IsEnabled.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Reflector.UserInterface
{
    /// <summary>
    /// Changing an item's Text, Image or IsEnabled raises its Changed event, which updates every
    /// live view of it. Any Add, Insert or Clear on an item collection raises the collection's
    /// Changed event, and the bar, submenu or context menu that owns the collection then rebuilds
    /// its views from scratch, disposing the old ones so they unhook from their items.
    /// CommandBarManager stacks its bars and sizes itself to their summed height. On a key-down
    /// message it runs the first enabled button whose shortcut equals the key code plus the current
    /// modifiers, searching bar by bar and through submenus.
    /// </summary>
    public enum CommandBarStyle
    {
        Menu,
        ToolBar
    }

    public abstract class CommandBarItem
    {
        private bool isEnabled = true;
        private Image image;
        private string text;

        internal event EventHandler Changed;

        protected CommandBarItem(Image image, string text)
        {
            this.image = image;
            this.text = text;
        }

        public bool IsEnabled
        {
            get { return isEnabled; }
            set { isEnabled = value; OnChanged(); }
        }

        public Image Image
        {
            get { return image; }
            set { image = value; OnChanged(); }
        }

        public string Text
        {
            get { return text; }
            set { text = value; OnChanged(); }
        }

        private void OnChanged()
        {
            if (Changed != null) Changed(this, EventArgs.Empty);
        }
    }

    public class CommandBarSeparator : CommandBarItem
    {
        public CommandBarSeparator() : base(null, "-")
        {
        }
    }

    public class CommandBarButton : CommandBarItem
    {
        private readonly EventHandler click;

        public CommandBarButton(Image image, string text, EventHandler click, Keys shortcut) : base(image, text)
        {
            this.click = click;
            Shortcut = shortcut;
        }

        public Keys Shortcut { get; private set; }

        // Runs the handler with the button as sender, unless the button is disabled.
        public void PerformClick()
        {
            if (IsEnabled && click != null) click(this, EventArgs.Empty);
        }
    }

    public class CommandBarMenu : CommandBarItem
    {
        public CommandBarMenu(string text) : base(null, text)
        {
            Items = new CommandBarItemCollection();
        }

        public CommandBarItemCollection Items { get; private set; }

        // Raised as the menu opens, before its items show.
        public event EventHandler DropDown;

        internal void OnDropDown()
        {
            if (DropDown != null) DropDown(this, EventArgs.Empty);
        }
    }

    public class CommandBarItemCollection : IEnumerable
    {
        private readonly ArrayList items = new ArrayList();

        internal event EventHandler Changed;

        public int Count
        {
            get { return items.Count; }
        }

        public CommandBarItem this[int index]
        {
            get { return (CommandBarItem)items[index]; }
        }

        public void Add(CommandBarItem item)
        {
            Insert(items.Count, item);
        }

        public CommandBarMenu AddMenu(string text)
        {
            CommandBarMenu menu = new CommandBarMenu(text);
            Add(menu);
            return menu;
        }

        public void Insert(int index, CommandBarItem item)
        {
            items.Insert(index, item);
            OnChanged();
        }

        public void Clear()
        {
            items.Clear();
            OnChanged();
        }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }

        // The enabled button with this shortcut, searched through the submenus too; null if none.
        internal CommandBarButton FindShortcut(Keys keys)
        {
            foreach (CommandBarItem item in items)
            {
                CommandBarButton button = item as CommandBarButton;
                CommandBarMenu menu = item as CommandBarMenu;
                if (button != null && button.IsEnabled && keys != Keys.None && button.Shortcut == keys) return button;
                if (menu == null) continue;
                CommandBarButton found = menu.Items.FindShortcut(keys);
                if (found != null) return found;
            }
            return null;
        }

        private void OnChanged()
        {
            if (Changed != null) Changed(this, EventArgs.Empty);
        }
    }

    // Fills ToolStrip item lists with views of command bar items.
    internal static class ToolStripViews
    {
        internal static void Fill(ToolStripItemCollection views, CommandBarItemCollection items, bool toolBar)
        {
            ToolStripItem[] old = new ToolStripItem[views.Count];
            views.CopyTo(old, 0);
            views.Clear();
            foreach (ToolStripItem view in old) view.Dispose();
            foreach (CommandBarItem item in items) views.Add(Create(item, toolBar));
        }

        // Links a view to its item until the view is disposed.
        internal static void Follow(Component view, CommandBarItem item, EventHandler update)
        {
            update(item, EventArgs.Empty);
            item.Changed += update;
            view.Disposed += delegate { item.Changed -= update; };
        }

        private static ToolStripItem Create(CommandBarItem item, bool toolBar)
        {
            if (item is CommandBarSeparator) return new ToolStripSeparator();
            ToolStripItem view;
            CommandBarMenu menu = item as CommandBarMenu;
            if (menu != null)
            {
                ToolStripMenuItem menuView = new ToolStripMenuItem();
                EventHandler fill = delegate { Fill(menuView.DropDownItems, menu.Items, false); };
                fill(menu, EventArgs.Empty);
                menu.Items.Changed += fill;
                menuView.Disposed += delegate { menu.Items.Changed -= fill; };
                menuView.DropDownOpening += delegate { menu.OnDropDown(); };
                view = menuView;
            }
            else
            {
                CommandBarButton button = (CommandBarButton)item;
                if (toolBar)
                {
                    view = new ToolStripButton();
                    view.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
                }
                else
                {
                    ToolStripMenuItem menuItem = new ToolStripMenuItem();
                    if (button.Shortcut != Keys.None)
                        menuItem.ShortcutKeyDisplayString = ShortcutText(button.Shortcut);
                    view = menuItem;
                }
                view.Click += delegate { button.PerformClick(); };
            }
            Follow(view, item, delegate
            {
                view.Text = item.Text;
                view.Image = item.Image;
                view.Enabled = item.IsEnabled;
            });
            return view;
        }

        private static string ShortcutText(Keys keys)
        {
            return new KeysConverter().ConvertToString(keys);
        }
    }

    public class CommandBar : Control
    {
        private readonly ToolStrip strip;

        public CommandBar(CommandBarStyle style)
        {
            Items = new CommandBarItemCollection();
            strip = style == CommandBarStyle.Menu ? new MenuStrip() : new ToolStrip();
            strip.Dock = DockStyle.Top;
            strip.SizeChanged += delegate { Height = strip.Height; };
            Items.Changed += delegate { ToolStripViews.Fill(strip.Items, Items, style == CommandBarStyle.ToolBar); };
            Controls.Add(strip);
            Height = strip.Height;
        }

        public CommandBarItemCollection Items { get; private set; }
    }

    public class CommandBarCollection : IEnumerable
    {
        private readonly CommandBarManager manager;
        private readonly ArrayList bars = new ArrayList();

        internal CommandBarCollection(CommandBarManager manager)
        {
            this.manager = manager;
        }

        public CommandBar this[int index]
        {
            get { return (CommandBar)bars[index]; }
        }

        // Each bar stacks below the ones added before it.
        public void Add(CommandBar bar)
        {
            bars.Add(bar);
            bar.Dock = DockStyle.Top;
            manager.Controls.Add(bar);
            bar.BringToFront();
            bar.SizeChanged += delegate { manager.FitBars(); };
            manager.FitBars();
        }

        public IEnumerator GetEnumerator()
        {
            return bars.GetEnumerator();
        }
    }

    public class CommandBarManager : Control
    {
        public CommandBarManager()
        {
            CommandBars = new CommandBarCollection(this);
            Dock = DockStyle.Top;
        }

        public CommandBarCollection CommandBars { get; private set; }

        internal void FitBars()
        {
            int height = 0;
            foreach (CommandBar bar in CommandBars) height += bar.Height;
            Height = height;
        }

        // Runs the enabled button whose shortcut is the key pressed with its modifiers.
        public override bool PreProcessMessage(ref Message msg)
        {
            const int WM_KEYDOWN = 0x100, WM_SYSKEYDOWN = 0x104;
            if (msg.Msg != WM_KEYDOWN && msg.Msg != WM_SYSKEYDOWN) return false;
            Keys keys = ((Keys)(int)(long)msg.WParam & Keys.KeyCode) | ModifierKeys;
            foreach (CommandBar bar in CommandBars)
            {
                CommandBarButton button = bar.Items.FindShortcut(keys);
                if (button != null)
                {
                    button.PerformClick();
                    return true;
                }
            }
            return false;
        }
    }

    public class CommandBarContextMenu : ContextMenu
    {
        public CommandBarContextMenu()
        {
            Items = new CommandBarItemCollection();
            Items.Changed += delegate { Fill(); };
        }

        public CommandBarItemCollection Items { get; private set; }

        private void Fill()
        {
            MenuItem[] old = new MenuItem[MenuItems.Count];
            MenuItems.CopyTo(old, 0);
            MenuItems.Clear();
            foreach (MenuItem view in old) view.Dispose();
            foreach (CommandBarItem item in Items)
            {
                CommandBarButton button = item as CommandBarButton;
                if (button == null)
                {
                    MenuItems.Add("-");
                    continue;
                }
                MenuItem view = new MenuItem(button.Text, delegate { button.PerformClick(); }, (Shortcut)button.Shortcut);
                ToolStripViews.Follow(view, button, delegate
                {
                    view.Text = button.Text;
                    view.Enabled = button.IsEnabled;
                });
                MenuItems.Add(view);
            }
        }
    }
}
