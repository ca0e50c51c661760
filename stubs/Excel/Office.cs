// Stand-in for Office's command bars (Microsoft.Office.Core). The add-in reads whether Excel's Open
// command is enabled, which it is not while a cell is being edited; this Excel never edits a cell.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
    public class _CommandBars
    {
        readonly List<CommandBar> bars = new List<CommandBar> { new CommandBar("Standard", "Open") };

        internal _CommandBars() { }

        public CommandBar this[object Index] =>
            bars.Find(b => string.Equals(b.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase))
            ?? throw new ArgumentException("No command bar " + Index);
    }

    public class CommandBar
    {
        internal CommandBar(string name, params string[] controls)
        {
            Name = name;
            Controls = new CommandBarControls(controls);
        }

        public string Name { get; }
        public CommandBarControls Controls { get; }
    }

    public class CommandBarControls
    {
        readonly List<CommandBarControl> controls = new List<CommandBarControl>();

        internal CommandBarControls(string[] captions)
        {
            foreach (var caption in captions) controls.Add(new CommandBarControl { Caption = caption });
        }

        public CommandBarControl this[object Index] =>
            controls.Find(c => string.Equals(c.Caption, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase))
            ?? throw new ArgumentException("No control " + Index);
    }

    public class CommandBarControl
    {
        public string Caption { get; internal set; }
        public bool Enabled { get; set; } = true;
    }
}
