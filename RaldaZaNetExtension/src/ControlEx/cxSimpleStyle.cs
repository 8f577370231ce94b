/*
 * Draws a splitter hot zone as an outlined box with a line of two-tone dots through its middle and
 * a small dashed-line arrow near each end. CalculateHotZoneRect takes the base rectangle and
 * stores the two arrow strips in fields. DrawHotZone calls it before painting because
 * DrawHotZoneArrow is fed those fields. DrawBackground draws the outline and the dots, swapping
 * the two dot colors when the zone is clicked. The colors are per-instance properties whose
 * defaults come from SystemColors.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace RaldaZa.NetExtension.ControlEx
{
public class cxSimpleStyle : CxHotZoneStyle
{
    private Color _ArrowColor;

    private Color _ArrowHighlightColor;

    private Color _LightColor;

    private Color _ShadowColor;

    private Color _DotsColor;

    private Color _DotsShadowColor;

    /// <summary>
    /// Arrow strips near the left/top and right/bottom ends of the hot zone; they only hold
    /// meaningful values after CalculateHotZoneRect has run.
    /// </summary>
    private Rectangle _LTArrowRect;

    private Rectangle _RBArrowRect;

    public cxSimpleStyle(SplitterEx owner) : base(owner)
    {
        _ArrowColor = SystemColors.WindowText;
        _ArrowHighlightColor = SystemColors.Window;
        _LightColor = SystemColors.ButtonShadow;
        _ShadowColor = SystemColors.ButtonShadow;
        _DotsColor = SystemColors.Highlight;
        _DotsShadowColor = SystemColors.Window;
    }

    public Color ArrowColor
    {
        get
        {
            return _ArrowColor;
        }
        set
        {
            _ArrowColor = value;
        }
    }

    public  Color ArrowHighlightColor
    {
        get
        {
            return _ArrowHighlightColor;
        }
        set
        {
            _ArrowHighlightColor = value;
        }
    }

    public Color LightColor
    {
        get
        {
            return _LightColor;
        }
        set
        {
            _LightColor = value;
        }
    }

    public Color ShadowColor
    {
        get
        {
            return _ShadowColor;
        }
        set
        {
            _ShadowColor = value;
        }
    }

    public Color DotsColor
    {
        get
        {
            return _DotsColor;
        }
        set
        {
            _DotsColor = value;
        }
    }

    public Color DotsShadowColor
    {
        get
        {
            return _DotsShadowColor;
        }
        set
        {
            _DotsShadowColor = value;
        }
    }

    /// <summary>
    /// Keeps the base rectangle and also places two 7-pixel arrow strips 5 pixels in from each end
    /// along the splitter's length. For left/right directions the strips span the full width; with
    /// Top 0 and Bottom 100 they cover y 5 to 11 and 88 to 94, so each sits 5 pixels from its edge.
    /// Other directions do the same horizontally.
    /// </summary>
    public override Rectangle CalculateHotZoneRect(Rectangle bounds)
    {
        Rectangle rect = base.CalculateHotZoneRect(bounds);
        switch (this.SplitterDirection())
        {
            case CxSplitterDirection.cxsdLeftToRight:
            case CxSplitterDirection.cxsdRightToLeft:
                this._LTArrowRect = new Rectangle(rect.Left, rect.Top + 5, rect.Width, 7);
                this._RBArrowRect = new Rectangle(rect.Left, rect.Bottom - 12, rect.Width, 7);
                break;
            default:
                this._LTArrowRect = new Rectangle(rect.Left + 5, rect.Top, 7, rect.Height);
                this._RBArrowRect = new Rectangle(rect.Right - 12, rect.Top, 7, rect.Height);
                break;
        }

        return rect;
    }

    /// <summary>
    /// Recomputes the rectangles first so the arrow fields match the current bounds, then paints
    /// the background and both arrows. Highlighted is passed as false, so the arrows are drawn in
    /// ArrowColor whether or not the zone is clicked.
    /// </summary>
    public override Rectangle DrawHotZone(Graphics canvas, Rectangle rect, bool clicked)
    {
        Rectangle result = this.CalculateHotZoneRect(rect);
        this.DrawBackground(canvas, result, false, clicked);
        this.DrawHotZoneArrow(canvas, this._LTArrowRect, false, clicked, ArrowColor, ArrowHighlightColor, this.SplitterDirection());
        this.DrawHotZoneArrow(canvas, this._RBArrowRect, false, clicked, ArrowColor, ArrowHighlightColor, this.SplitterDirection());
        return result;
    }

    /// <summary>
    /// Outlines the rectangle with ShadowColor, then lays dots along its center line. For
    /// top/bottom directions this is a horizontal row at the vertical middle; otherwise it is a
    /// vertical column at the horizontal middle.
    /// </summary>
    public override void DrawBackground(Graphics canvas, Rectangle rect, bool highlighted, bool clicked)
    {
        int offset = 0;
        // One pen is reused for the outline and every dot; only its color changes between calls.
        Pen p = new Pen(this.ShadowColor);
        canvas.DrawRectangle(p, rect);
        switch (this.SplitterDirection())
        {
            case CxSplitterDirection.cxsdTopToBottom:
            case CxSplitterDirection.cxsdBottomToTop:
                offset = rect.Top + rect.Height / 2;
                // Dots start 15 pixels in and repeat every 3 pixels; with Width 62, (62 - 32) / 3
                // = 10 and the inclusive bound gives 11 dots, the last at Left + 45. Integer
                // division truncates toward zero, so a width of 30 still yields one dot while a
                // width of 20 yields none.
                for (int i = 0; i <= (rect.Width - 32) / 3; i++)
                {
                    // Each dot is two small squares, the second one pixel right and down;
                    // unclicked puts DotsShadowColor on the upper-left square and DotsColor on the
                    // lower-right, and clicked swaps them.
                    if (!clicked)
                    {
                        p.Color = this.DotsShadowColor;
                        canvas.DrawRectangle(p, rect.Left + 15 + i * 3, offset, 1, 1);
                        p.Color = this.DotsColor;
                        canvas.DrawRectangle(p, rect.Left + 16 + i * 3, offset + 1, 1, 1);
                    }
                    else
                    {
                        p.Color = this.DotsColor;
                        canvas.DrawRectangle(p, rect.Left + 15 + i * 3, offset, 1, 1);
                        p.Color = this.DotsShadowColor;
                        canvas.DrawRectangle(p, rect.Left + 16 + i * 3, offset + 1, 1, 1);
                    }
                }
                break;
            default:
                offset = rect.Left + rect.Width / 2;
                // This branch uses an exclusive bound, so a height of 62 gives (62 - 32) / 3 = 10
                // dots and any height below 35 gives none.
                for (int i = 0; i < (rect.Height - 32) / 3; i++)
                {
                    if (!clicked)
                    {
                        p.Color = this.DotsShadowColor;
                        canvas.DrawRectangle(p, offset, rect.Top + 15 + i * 3, 1, 1);
                        p.Color = this.DotsColor;
                        canvas.DrawRectangle(p, offset + 1, rect.Top + 16 + i * 3, 1, 1);
                    }
                    else
                    {
                        p.Color = this.DotsColor;
                        canvas.DrawRectangle(p, offset, rect.Top + 15 + i * 3, 1, 1);
                        p.Color = this.DotsShadowColor;
                        canvas.DrawRectangle(p, offset + 1, rect.Top + 16 + i * 3, 1, 1);
                    }
                }
                break;
        }
    }

    /// <summary>
    /// Draws a four-row chevron of short dashed segments inside ARect whose tip points the way the
    /// direction names, e.g. LeftToRight points right; values other than the four handled draw
    /// nothing. ArrowHighlightColor is used only when highlighted and not clicked.
    /// </summary>
    public void DrawHotZoneArrow(System.Drawing.Graphics ACanvas, System.Drawing.Rectangle ARect, bool AHighlighted, bool AClicked, System.Drawing.Color ArrowColor, System.Drawing.Color ArrowHighlightColor, RaldaZa.NetExtension.ControlEx.CxSplitterDirection ASplitterDirection)
    {
        int RevisionSpace = 0;
        int Center = 0;
        int Width;
        System.Drawing.Color Cl;
        
        if (!AHighlighted || AClicked)
            Cl = ArrowColor;
        else
            Cl = ArrowHighlightColor;

        switch (ASplitterDirection)
        {
            case CxSplitterDirection.cxsdLeftToRight:
            case CxSplitterDirection.cxsdRightToLeft:
                {
                    // Center is the cross-axis size rounded down to even, halved, plus one: a
                    // 7-pixel strip gives 6, so the tip row sits at offset 4 and the rows span
                    // offsets 1 to 7.
                    Width = ARect.Height;
                    if (Width % 2 != 0)
                        --Width;
                    Center = (Width / 2) + 1;
                    break;
                }
            default:
                {
                    Width = ARect.Width;
                    if (Width % 2 != 0)
                        --Width;
                    Center = (Width / 2) + 1;
                    break;
                }
        }

        switch (ASplitterDirection)
        {
            case CxSplitterDirection.cxsdLeftToRight:
                {
                    for (int I = 0; I <= 3; I++)
                    {
                        if (I == 3)
                            RevisionSpace = 1;
                        else
                            RevisionSpace = 0;
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + 4 - I + RevisionSpace, ARect.Top + Center - I), new Point(ARect.Left + 6 - I, ARect.Top + Center - I));
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + 4 - I + RevisionSpace, ARect.Top + Center + I), new Point(ARect.Left + 6 - I, ARect.Top + Center + I));
                    }
                    break;
                }
            case CxSplitterDirection.cxsdRightToLeft:
                {
                    // Mirror of the left-to-right case: rows move right as they leave the tip, and
                    // RevisionSpace trims the end of the outermost row, so at I = 3 it spans Left
                    // + 5 to Left + 6.
                    for (int I = 0; I <= 3; I++)
                    {
                        if (I == 3)
                            RevisionSpace = -1;
                        else
                            RevisionSpace = 0;
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + 2 + I, ARect.Top + Center - I), new Point(ARect.Left + 4 + I + RevisionSpace, ARect.Top + Center - I));
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + 2 + I, ARect.Top + Center + I), new Point(ARect.Left + 4 + I + RevisionSpace, ARect.Top + Center + I));
                    }
                    break;
                }
            case CxSplitterDirection.cxsdTopToBottom:
                {
                    for (int I = 0; I <= 3; I++)
                    {
                        if (I == 3)
                            RevisionSpace = 1;
                        else
                            RevisionSpace = 0;
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + Center - I, ARect.Top + 4 - I + RevisionSpace), new Point(ARect.Left + Center - I, ARect.Top + 6 - I));
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + Center + I, ARect.Top + 4 - I + RevisionSpace), new Point(ARect.Left + Center + I, ARect.Top + 6 - I));
                    }
                    break;
                }
            case CxSplitterDirection.cxsdBottomToTop:
                {
                    for (int I = 0; I <= 3; I++)
                    {
                        if (I == 3)
                            RevisionSpace = -1;
                        else
                            RevisionSpace = 0;
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + Center - I, ARect.Top + 2 + I), new Point(ARect.Left + Center - I, ARect.Top + 4 + I + RevisionSpace));
                        DrawDashLine(ACanvas, Cl, new Point(ARect.Left + Center + I, ARect.Top + 2 + I), new Point(ARect.Left + Center + I, ARect.Top + 4 + I + RevisionSpace));
                    }
                    break;
                }
        }

    }

    public void DrawCanvasLine(System.Drawing.Graphics ACanvas, System.Drawing.Color AColor, System.Drawing.Point AFromPoint, System.Drawing.Point AToPoint)
    {
        // Draws a plain 1-pixel line; a new Pen has a Solid dash style by default, so this paints
        // the same as DrawSolidLine.
        Pen PenLine = new Pen(AColor, 1f);
        ACanvas.DrawLine(PenLine, AFromPoint, AToPoint);
    }

    public void DrawDashLine(System.Drawing.Graphics ACanvas, System.Drawing.Color AColor, System.Drawing.Point AFromPoint, System.Drawing.Point AToPoint)
    {
        // Same as DrawCanvasLine but with DashStyle.Dash; DrawHotZoneArrow draws every arrow
        // segment through this method.
        Pen PenLine = new Pen(AColor, 1f);
        PenLine.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
        ACanvas.DrawLine(PenLine, AFromPoint, AToPoint);
    }

    public void DrawSolidLine(System.Drawing.Graphics ACanvas, System.Drawing.Color AColor, System.Drawing.Point AFromPoint, System.Drawing.Point AToPoint)
    {
        Pen PenLine = new Pen(AColor, 1f);
        PenLine.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid;
        ACanvas.DrawLine(PenLine, AFromPoint, AToPoint);
    }
}
}
