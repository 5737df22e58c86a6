// Stand-in for the Office core object model (Microsoft.Office.Core), which cannot be had here:
// the enums the suite names and the command bars that add-ins add buttons to. The host
// (powerpnt stand-in) shows each visible command bar as a toolbar and raises Click.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
    /// <summary>
    /// Only msoTrue and msoFalse are kept here; Office's enum also has msoCTrue, msoTriStateMixed
    /// and msoTriStateToggle.
    /// </summary>
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0
    }

    public enum MsoShapeType
    {
        msoAutoShape = 1,
        msoGroup = 6,
        msoOLEControlObject = 12,
        msoPicture = 13,
        msoPlaceholder = 14,
        msoTextBox = 17
    }

    public enum MsoControlType
    {
        msoControlButton = 1
    }

    public enum MsoButtonStyle
    {
        msoButtonIcon = 1,
        msoButtonCaption = 2,
        msoButtonIconAndCaption = 3
    }

    public enum MsoBarPosition
    {
        msoBarTop = 1
    }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBars : IEnumerable
    {
        private readonly List<CommandBar> _bars = new List<CommandBar>();

        public int Count
        {
            get { return _bars.Count; }
        }

        /// <summary>A bar by 1-based index or by name; an unknown name fails as in Office.</summary>
        public CommandBar this[object Index]
        {
            get
            {
                if (Index is int)
                    return _bars[(int)Index - 1];
                foreach (CommandBar bar in _bars)
                    if (string.Equals(bar.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase))
                        return bar;
                throw new ArgumentException("Value does not fall within the expected range.");
            }
        }

        /// <summary>
        /// MenuBar and Temporary are ignored, so the bar is built the same either way, whereas in
        /// Office a true MenuBar makes the new bar replace the active menu bar.
        /// </summary>
        public CommandBar Add(object Name, object Position, object MenuBar, object Temporary)
        {
            var bar = new CommandBar(this, Name == null || Name == Type.Missing ? "Custom " + (_bars.Count + 1) : Convert.ToString(Name));
            if (Position is MsoBarPosition)
                bar.Position = (MsoBarPosition)Position;
            _bars.Add(bar);
            return bar;
        }

        internal void Remove(CommandBar bar)
        {
            _bars.Remove(bar);
        }

        public IEnumerator GetEnumerator()
        {
            return _bars.ToArray().GetEnumerator();
        }
    }

    public class CommandBar
    {
        private readonly CommandBars _owner;

        internal CommandBar(CommandBars owner, string name)
        {
            _owner = owner;
            Name = name;
            Controls = new CommandBarControls(this);
            Position = MsoBarPosition.msoBarTop;
        }

        public string Name { get; set; }
        public bool Visible { get; set; }
        public bool Enabled { get; set; } = true;
        public MsoBarPosition Position { get; set; }
        public CommandBarControls Controls { get; private set; }

        public void Delete()
        {
            _owner.Remove(this);
        }
    }

    public class CommandBarControls : IEnumerable
    {
        private readonly List<CommandBarControl> _controls = new List<CommandBarControl>();
        private readonly CommandBar _parent;

        internal CommandBarControls(CommandBar parent)
        {
            _parent = parent;
        }

        public int Count
        {
            get { return _controls.Count; }
        }

        public CommandBarControl this[object Index]
        {
            get
            {
                if (Index is int)
                    return _controls[(int)Index - 1];
                foreach (CommandBarControl control in _controls)
                    if (string.Equals(control.Caption, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase))
                        return control;
                throw new ArgumentException("Value does not fall within the expected range.");
            }
        }

        /// <summary>Adds a button (the only control type the stand-in has) before the 1-based Before, else last.</summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            // Id, Parameter and Temporary are ignored, so each call gives a new blank custom
            // button, where in Office an Id names a built-in control to add.
            if (Type != null && Type != System.Type.Missing && (MsoControlType)Type != MsoControlType.msoControlButton)
                throw new COMException("Only buttons can be added to a command bar.");
            var button = new CommandBarButton(_parent);
            if (Before is int && (int)Before >= 1 && (int)Before <= _controls.Count)
                _controls.Insert((int)Before - 1, button);
            else
                _controls.Add(button);
            return button;
        }

        internal void Remove(CommandBarControl control)
        {
            _controls.Remove(control);
        }

        public IEnumerator GetEnumerator()
        {
            return _controls.ToArray().GetEnumerator();
        }
    }

    public class CommandBarControl
    {
        internal CommandBarControl(CommandBar parent)
        {
            Parent = parent;
        }

        public CommandBar Parent { get; private set; }
        public string Caption { get; set; } = string.Empty;
        public string TooltipText { get; set; } = string.Empty;
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool BeginGroup { get; set; }

        public void Delete()
        {
            Parent.Controls.Remove(this);
        }
    }

    public class CommandBarButton : CommandBarControl
    {
        internal CommandBarButton(CommandBar parent) : base(parent)
        {
        }

        public MsoButtonStyle Style { get; set; }
        /// <summary>The button's face; the stand-in takes a plain image.</summary>
        public Image Picture { get; set; }

        public event _CommandBarButtonEvents_ClickEventHandler Click;

        /// <summary>Done by the host when the user clicks the button.</summary>
        public void Execute()
        {
            bool cancelDefault = false;
            if (Click != null)
                Click(this, ref cancelDefault);
        }
    }
}
