// Stand-in for Office's command bars (Microsoft.Office.Core): there is no Office here, so the bars and
// their buttons live in memory, with only the members that CodeLiner4 calls.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Core
{
    public enum MsoBarPosition { msoBarLeft = 0, msoBarTop = 1, msoBarRight = 2, msoBarBottom = 3, msoBarFloating = 4 }
    public enum MsoControlType { msoControlButton = 1 }
    public enum MsoButtonStyle { msoButtonAutomatic = 0, msoButtonIcon = 1, msoButtonCaption = 2, msoButtonIconAndCaption = 3 }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBars
    {
        private readonly List<CommandBar> bars = new List<CommandBar>();

        // Like Office, a missing bar raises an error.
        public CommandBar this[object Index] =>
            bars.FirstOrDefault(b => b.Name == (string)Index) ?? throw new ArgumentException("No command bar named " + Index);

        /// <summary>
        /// Position, MenuBar and Temporary are ignored in this stub, unlike Office, which places
        /// the bar by Position and drops a Temporary bar when the host closes.
        /// </summary>
        public CommandBar Add(object Name, object Position, object MenuBar = null, object Temporary = null)
        {
            var bar = new CommandBar(this, (string)Name);
            bars.Add(bar);
            return bar;
        }

        /// <summary>
        /// Type and Id are ignored in this stub, unlike Office, which also matches on them; only
        /// Tag is compared.
        /// </summary>
        public CommandBarControl FindControl(object Type = null, object Id = null, object Tag = null) =>
            AllControls().FirstOrDefault(c => Equals(c.Tag, Tag));

        internal IEnumerable<CommandBarControl> AllControls() => bars.SelectMany(b => b.Controls.items).ToList();
    }

    public class CommandBar
    {
        internal CommandBar(CommandBars owner, string name) { Owner = owner; Name = name; Controls = new CommandBarControls(this); }
        internal CommandBars Owner { get; }
        public string Name { get; }
        public bool Visible { get; set; }
        public CommandBarControls Controls { get; }
    }

    public class CommandBarControls
    {
        internal readonly List<CommandBarControl> items = new List<CommandBarControl>();
        private readonly CommandBar bar;
        internal CommandBarControls(CommandBar bar) { this.bar = bar; }

        /// <summary>
        /// Type is ignored, so every control is a button here.
        /// </summary>
        public CommandBarControl Add(object Type)
        {
            var control = new CommandBarButton { Bar = bar };
            items.Add(control);
            return control;
        }

        public int Count => items.Count;
        public CommandBarControl this[object Index] => items[Convert.ToInt32(Index) - 1];
    }

    public class CommandBarControl
    {
        internal CommandBar Bar;
        public string Caption { get; set; } = "";
        public string TooltipText { get; set; } = "";
        public string Tag { get; set; } = "";
        public MsoButtonStyle Style { get; set; }
        public int FaceId { get; set; }

        public void Delete() => Bar.Controls.items.Remove(this);

        // As Office does, a click raises Click on every button that shares this one's Tag, with this one as Ctrl.
        public void Execute()
        {
            bool cancelDefault = false;
            foreach (var button in Bar.Owner.AllControls().OfType<CommandBarButton>().Where(c => c.Tag == Tag))
                button.RaiseClick((CommandBarButton)this, ref cancelDefault);
        }
    }

    public class CommandBarButton : CommandBarControl
    {
        public event _CommandBarButtonEvents_ClickEventHandler Click;
        internal void RaiseClick(CommandBarButton ctrl, ref bool cancelDefault) => Click?.Invoke(ctrl, ref cancelDefault);
    }
}
