/*
 * Provides a WinForms Splitter and three enums: open/closed state, arrow direction and hot-zone
 * drawing style. Besides normal dragging, a click inside a painted hot zone collapses or restores
 * a sibling control that is found by name. HotZoneStyle builds a style object into HotZone, and
 * this class asks that object for the hot-zone rectangle and for the painting. The mouse handlers
 * share the pressed, in-zone and dragged flags to tell a click on the zone from a drag. A click
 * saves the control's size on mouse down and zeroes or restores it on mouse up, while
 * OnSplitterMoved updates State after drags so CalculateSplitterDirection reports the matching
 * direction.
 */
using RaldaZa.Lang;
using RaldaZa.Win32;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace RaldaZa.NetExtension.ControlEx
{
    #region

    /// <summary>
    /// Open or closed state kept in SplitterEx.State; closed means the associated control was
    /// collapsed to zero along the docked axis, either by a hot-zone click or by dragging the
    /// splitter to its edge.
    /// </summary>
    public enum CxSplitterState
    {
        /// <summary>
        /// Splitter处于打开状态
        /// </summary>
        [Description("Splitter处于打开状态")]
        ssOpened,

        /// <summary>
        /// Splitter处于关闭状态
        /// </summary>
        [Description("Splitter处于关闭状态")]
        ssClosed
    }

    /// <summary>
    /// Direction returned by CalculateSplitterDirection: while open it points toward the edge the
    /// associated control collapses into, and while closed it points away from that edge.
    /// </summary>
    public enum CxSplitterDirection
    {
        /// <summary>
        /// 热区箭头的走向为从左向右
        /// </summary>
        [Description("热区箭头的走向为从左向右")]
        cxsdLeftToRight,

        /// <summary>
        /// 热区箭头的走向为从右向左 
        /// </summary>
        [Description("热区箭头的走向为从右向左")]
        cxsdRightToLeft,

        /// <summary>
        /// 热区箭头的走向为从上向下 
        /// </summary>
        [Description("热区箭头的走向为从从上向下")]
        cxsdTopToBottom,

        /// <summary>
        /// 热区箭头的走向为从下向上 
        /// </summary>
        [Description("热区箭头的走向为从下向上")]
        cxsdBottomToTop
    }

    #endregion

    #region HotZoneStyle

    /// <summary>
    /// Selects which style class CreateHotZone builds; None leaves HotZone null, so nothing is
    /// drawn and no point counts as inside the hot zone.
    /// </summary>
    public enum CxSplitterHotZoneStyle
    {
        /// <summary>
        /// 不处理Splitter的显示风格
        /// </summary>
        [Description("不处理Splitter的显示风格")]
        None,

        /// <summary>
        /// XP任务栏的风格
        /// </summary>
        [Description("XP任务栏的风格")]
        XPTaskBar,

        /// <summary>
        /// 简单的风格
        /// </summary>
        [Description("简单的风格")]
        Simple,

        /// <summary>
        /// MediaPlayer 8.0 的风格
        /// </summary>
        [Description("MediaPlayer 8.0 的风格")]
        MediaPlayer8
    }

    #endregion

    /// <summary>
    /// 扩展的Splitter控件。
    /// </summary>
    public sealed class SplitterEx : Splitter
    {
        /// <summary>
        /// Splitter的热区尺寸缺省值。
        /// </summary>
        public const int SplitterDefaultSize = 8;

        #region 私有字段

        /// <summary>
        /// 指示当前的鼠标按键是否被按下。
        /// </summary>
        private bool _MouseClicked;

        /// <summary>
        /// 指示当前的鼠标位置情况是否在热区上。
        /// </summary>
        private bool _MouseInHotZone;

        /// <summary>
        /// 指示热区的位置是否已经变化过了。
        /// </summary>
        private bool _IsHotZoneDragged;

        /// <summary>
        /// 热区的样式。
        /// </summary>
        private CxSplitterHotZoneStyle _HotZoneStyle;

        #endregion

        #region CxSplitterEx

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors"),
        System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),
        System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Maintainability",
            "CA1506:AvoidExcessiveClassCoupling")]
        public SplitterEx()
        {
            // Starts with the arrow cursor; OnMouseMove switches to a split cursor only when the
            // pointer is outside the hot zone and the cursor is still Default.
            this.Cursor = Cursors.Default;

            //缺省属性值
            MinSize = 0;
            // State starts opened, and HotZone stays null until HotZoneStyle is assigned, because
            // the constructor does not call CreateHotZone.
            State = CxSplitterState.ssOpened;
        }
        #endregion

        #region PublicProperty

        /// <summary>
        /// 热区的样式。
        /// </summary>
        public CxSplitterHotZoneStyle HotZoneStyle
        {
            get { return _HotZoneStyle; }
            set
            {
                _HotZoneStyle = value;
                // Every assignment, even of the same style, replaces HotZone with a fresh object,
                // so a SizePercent set earlier on the old object is lost; set HotZoneStyle before
                // SizePercent.
                CreateHotZone();
            }
        }

        /// <summary>
        /// 当前的热区。
        /// </summary>
        public CxHotZoneStyle HotZone
        {
            // Publicly settable, so callers can install their own CxHotZoneStyle, but
            // CreateHotZone overwrites it whenever HotZoneStyle is assigned.
            get;
            set;
        }

        /// <summary>
        /// 取得或设置当前的Splitter击活的控件。
        /// </summary>
        public string AssociatedControl
        {
            // Name looked up in Parent.Controls by the private Control property each time it is
            // read; null or empty means hot-zone clicks resize nothing.
            get;
            set;
        }

        /// <summary>
        /// 取得或设置热区的大小（百分比）。
        /// </summary>
        public int SizePercent
        {
            get
            {
                // Reports 0 while HotZone is null, and the setter ignores writes in that case, so
                // with style None the percentage cannot be stored.
                int result = 0;
                if (HotZone != null)
                {
                    result = HotZone.SizePercent;
                }
                return result;
            }
            set
            {
                if (HotZone != null)
                {
                    HotZone.SizePercent = value;
                }
            }
        }

        /// <summary>
        /// 取得Splitter当前击活的控件。
        /// </summary>
        private Control Control
        {
            get
            {
                Control result = null;
                if (!string.IsNullOrEmpty(AssociatedControl))
                {
                    // The string indexer of Control.ControlCollection returns null when no child
                    // has this name, so a misspelled name behaves like having no associated
                    // control; Parent must already be set when this runs.
                    result = Parent.Controls[AssociatedControl];
                }
                return result;
            }
        }

        /// <summary>
        /// 当前的Splitter的状态。
        /// </summary>
        private CxSplitterState State
        {
            // Within this class State is read only by CalculateSplitterDirection; OnMouseUp
            // decides between collapse and restore from the control's actual size, not from this
            // value.
            get;
            set;
        }

        /// <summary>
        /// Splitter关闭后，保存被击活的控件的原始尺寸。
        /// </summary>
        private Size SavedControlSize
        {
            // Written only on a mouse-down inside the hot zone while the control is non-empty
            // along the docked axis, so it keeps the last open size across collapses; it starts as
            // an all-zero Size.
            get;
            set;
        }

        /// <summary>
        /// Splitter关闭后被击活的控件的尺寸下限值。
        /// </summary>
        public Size DefaultMinSize
        {
            // Consulted on restore only when the saved extent is 25 pixels or less; a component
            // that is zero or negative falls back to 25.
            get;
            set;
        }

        /// <summary>
        /// 设置Splitter当前的状态。
        /// </summary>
        /// 该属性仅用于在运行期间对Splitter的状态进行初始化，不会改变被击活控件的状态。
        public CxSplitterState CurrentState
        {
            set
            {
                // Changes only the reported arrow direction and leaves the associated control's
                // size alone, so set it to match a control that starts out collapsed.
                State = value;
            }
        }

        #endregion

        #region PirvateMethod

        /// <summary>
        /// 根据指定的HotZoneStyle创建HotZone。
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private void CreateHotZone()
        {
            // The default branch leaves HotZone unchanged for values outside the enum.
            switch (_HotZoneStyle)
            {
                case CxSplitterHotZoneStyle.None:
                    {
                        HotZone = null;
                        break;
                    }
                case CxSplitterHotZoneStyle.XPTaskBar:
                    {
                        HotZone = new cxXPTaskBarStyle(this);
                        break;
                    }
                case CxSplitterHotZoneStyle.Simple:
                    {
                        HotZone = new cxSimpleStyle(this);
                        break;
                    }
                case CxSplitterHotZoneStyle.MediaPlayer8:
                    {
                        HotZone = new cxMediaPlayer8Style(this);
                        break;
                    }
                default:
                    break;
            }
        }
        #endregion

        #region UserDraw

        /// <summary>
        /// 重画Splitter。
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Only the hot zone is drawn here; without a visible HotZone this override paints
            // nothing itself.
            if (HotZone != null && HotZone.Visible)
            {
                DrawHotZone(e.Graphics, e.ClipRectangle);
            }
        }

        /// <summary>
        /// 当Splitter的尺寸发生变化时重画Splitter。
        /// </summary>
        /// <param name="e"></param>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            // Refresh repaints at once, so the hot zone, whose rectangle is computed from
            // ClientRectangle, is redrawn at the new size.
            Refresh();
        }

        /// <summary>
        /// 绘制热区。
        /// </summary>
        /// <param name="canvas"></param>
        /// <param name="rect"></param>
        private void DrawHotZone(Graphics canvas, Rectangle rect)
        {
            if (HotZone != null)
            {
                // The pressed look is requested only while the left button is held and the last
                // tracked pointer position is still inside the zone.
                HotZone.DrawHotZone(canvas, rect,
                    _MouseClicked && _MouseInHotZone);
            }
        }
        #endregion

        #region PublicMethod

        /// <summary>
        /// 计算当前的热区上的箭头符号的方向。
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        public CxSplitterDirection CalculateSplitterDirection()
        {
            // Used as is for DockStyle.None and Fill, which no case handles. Example: Dock Top
            // while opened gives BottomToTop, an upward arrow toward the top edge the control
            // collapses into, and after closing it gives TopToBottom.
            CxSplitterDirection result = CxSplitterDirection.cxsdLeftToRight;
            switch (Dock)
            {
                case DockStyle.Left:
                    {
                        if (State == CxSplitterState.ssOpened)
                        {
                            result = CxSplitterDirection.cxsdRightToLeft;
                        }
                        else
                        {
                            result = CxSplitterDirection.cxsdLeftToRight;
                        }
                        break;
                    }
                case DockStyle.Right:
                    {
                        if (State == CxSplitterState.ssOpened)
                        {
                            result = CxSplitterDirection.cxsdLeftToRight;
                        }
                        else
                        {
                            result = CxSplitterDirection.cxsdRightToLeft;
                        }
                        break;
                    }
                case DockStyle.Top:
                    {
                        if (State == CxSplitterState.ssOpened)
                        {
                            result = CxSplitterDirection.cxsdBottomToTop;
                        }
                        else
                        {
                            result = CxSplitterDirection.cxsdTopToBottom;
                        }
                        break;
                    }
                case DockStyle.Bottom:
                    {
                        if (State == CxSplitterState.ssOpened)
                        {
                            result = CxSplitterDirection.cxsdTopToBottom;
                        }
                        else
                        {
                            result = CxSplitterDirection.cxsdBottomToTop;
                        }
                        break;
                    }
            }
            return result;
        }

        /// <summary>
        /// 处理鼠标按键的事件，判断有无击活热区的可能。
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left)
            {
                // Set before UpdateMouseStates so that the Invalidate below paints the zone in its
                // pressed look.
                _MouseClicked = true;
                UpdateMouseStates(e.X, e.Y);
                if (_MouseInHotZone)
                {
                    // Cleared on each press in the zone; OnSplitterMoving sets it again if the
                    // press turns into a drag, and OnMouseUp reads it to decide whether this was a
                    // click.
                    _IsHotZoneDragged = false;
                    Invalidate();

                    //保存当前控件的尺寸信息
                    if (Control != null)
                    {
                        // The size is saved only while the control has width (left or right
                        // docking) or height (top or bottom docking), so pressing on a collapsed
                        // control does not overwrite the size to restore with zero.
                        if (Dock == DockStyle.Left || Dock == DockStyle.Right)
                        {
                            if (Control.Width > 0)
                            {
                                SavedControlSize = Control.Size;
                            }
                        }
                        else
                        {
                            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
                            {
                                if (Control.Height > 0)
                                {
                                    SavedControlSize = Control.Size;
                                }
                            }
                        }
                    }
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            UpdateMouseStates(e.X, e.Y);

            if (_MouseInHotZone)
            {
                // The arrow cursor over the zone marks a click target instead of a drag handle.
                Cursor = Cursors.Default;
            }
            else
            {
                // Outside the zone the split cursor is assigned only while the cursor is still
                // Default, so it is set once per entry rather than on every move; HSplit is used
                // for top or bottom docking and VSplit for every other Dock value.
                if (Cursor == Cursors.Default)
                {
                    if (Dock == DockStyle.Bottom || Dock == DockStyle.Top)
                    {
                        Cursor = Cursors.HSplit;
                    }
                    else
                    {
                        Cursor = Cursors.VSplit;
                    }
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Left)
            {
                // The button flag is cleared first so the final Refresh paints the zone unpressed,
                // and the release position is tested again, so releasing outside the zone cancels
                // the toggle.
                _MouseClicked = false;
                UpdateMouseStates(e.X, e.Y);
                if (Control != null)
                {
                    // A press that moved the splitter counts as a drag, not a click, and leaves
                    // the control's size alone.
                    if (_MouseInHotZone && !_IsHotZoneDragged)
                    {
                        if (Dock == DockStyle.Left || Dock == DockStyle.Right)
                        {
                            // A control with width is collapsed; otherwise it is restored.
                            // Example: a saved width of 180 restores to 180, while a saved width
                            // of 20 is not above 25, so DefaultMinSize.Width is used if it is
                            // positive, else 25.
                            if (Control.Width > 0)
                            {
                                Control.Width = 0;
                                State = CxSplitterState.ssClosed;
                            }
                            else
                            {
                                if (SavedControlSize.Width > 25)
                                {
                                    Control.Width = SavedControlSize.Width;
                                }
                                else
                                {
                                    if (DefaultMinSize.Width > 0)
                                    {
                                        Control.Width = DefaultMinSize.Width;
                                    }
                                    else
                                    {
                                        Control.Width = 25;
                                    }
                                }
                                State = CxSplitterState.ssOpened;
                            }
                        }
                        else
                        {
                            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
                            {
                                // Same rule on heights: a saved height of 0, as when nothing was
                                // ever saved, falls back to DefaultMinSize.Height or to 25.
                                if (Control.Height > 0)
                                {
                                    Control.Height = 0;
                                    State = CxSplitterState.ssClosed;
                                }
                                else
                                {
                                    if (SavedControlSize.Height > 25)
                                    {
                                        Control.Height = SavedControlSize.Height;
                                    }
                                    else
                                    {
                                        if (DefaultMinSize.Height > 0)
                                        {
                                            Control.Height = DefaultMinSize.Height;
                                        }
                                        else
                                        {
                                            Control.Height = 25;
                                        }
                                    }
                                    State = CxSplitterState.ssOpened;
                                }
                            }
                        }
                    }
                }
                // Runs on every left release, click or not, so the pressed look is cleared and the
                // new size is drawn.
                Refresh();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            // Clears the in-zone flag and resets the cursor to Default, so the next OnMouseMove
            // outside the zone picks the split cursor again.
            _MouseInHotZone = false;
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// 判断鼠标指定的参数是否在热区上。
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        private void UpdateMouseStates(int x, int y)
        {
            // A null HotZone makes every point count as outside the zone.
            if (IsPointInHotZone(x, y))
            {
                _MouseInHotZone = true;
            }
            else
            {
                _MouseInHotZone = false;
            }
        }

        /// <summary>
        /// 判断指定的点是否是在热区中。
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public bool IsPointInHotZone(int x, int y)
        {
            if (HotZone != null)
            {
                Rectangle m_rect = HotZone.CalculateHotZoneRect(ClientRectangle);
                // All four edges count as inside, and Rectangle.Right and Bottom are one past the
                // last pixel, so a zone at X 10 with Width 20 accepts x from 10 through 30.
                return ((x >= m_rect.Left && x <= m_rect.Right) && y >= m_rect.Top) && (y <= m_rect.Bottom);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Splitter的控件在移动的过程中触发该事件。
        /// </summary>
        /// <param name="sevent"></param>
        protected override void OnSplitterMoving(SplitterEventArgs sevent)
        {
            base.OnSplitterMoving(sevent);
            // Raised repeatedly during a drag; any movement marks the current press as a drag, so
            // OnMouseUp skips the collapse toggle.
            _IsHotZoneDragged = true;
        }

        /// <summary>
        /// Splitter的控件在发生移动后触发该事件。
        /// </summary>
        /// <param name="sevent"></param>
        protected override void OnSplitterMoved(SplitterEventArgs sevent)
        {
            base.OnSplitterMoved(sevent);
            //当被Collapse的直接用拖拽方式去改变大小后，splitter的状态也将会变化。
            switch (Dock)
            {
                // SplitX and SplitY give the splitter's new position in the parent; a position at
                // the docked edge is read as the associated control having been dragged to zero.
                case DockStyle.Left:
                    {
                        if (sevent.SplitX == 0)
                        {
                            State = CxSplitterState.ssClosed;
                        }
                        else
                        {
                            State = CxSplitterState.ssOpened;
                        }
                        break;
                    }
                case DockStyle.Right:
                    {
                        // For right docking the closed position is the parent's client width minus
                        // this splitter's width: with a 600-pixel-wide parent and Width 8, SplitX
                        // 592 counts as closed and any other value as opened.
                        if (sevent.SplitX == Parent.ClientRectangle.Width - Width)
                        {
                            State = CxSplitterState.ssClosed;
                        }
                        else
                        {
                            State = CxSplitterState.ssOpened;
                        }
                        break;
                    }
                case DockStyle.Top:
                    {
                        if (sevent.SplitY == 0)
                        {
                            State = CxSplitterState.ssClosed;
                        }
                        else
                        {
                            State = CxSplitterState.ssOpened;
                        }
                        break;
                    }
                case DockStyle.Bottom:
                    {
                        // Same rule vertically: the parent's client height minus this splitter's
                        // height marks a collapsed bottom control.
                        if (sevent.SplitY == Parent.ClientRectangle.Height - Height)
                        {
                            State = CxSplitterState.ssClosed;
                        }
                        else
                        {
                            State = CxSplitterState.ssOpened;
                        }
                        break;
                    }
            }
        }
        #endregion
    }
}
