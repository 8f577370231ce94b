/*
 * Draws a splitter hot zone as two staggered lines of small embossed dots. CalculateHotZoneRect
 * centers a strip on the splitter, sized by SizePercent, and stores it in HotZoneRect. It also
 * splits that strip into two half-width point rectangles offset from each other. DrawHotZone runs
 * it first and then fills each half through DrawSplitterDots. Each dot is two overlapping 2x2
 * squares in LightColor and ShadowColor, and the drawing order decides which one stays on top.
 */
using System.Drawing;

namespace RaldaZa.NetExtension.ControlEx
{
public class cxXPTaskBarStyle : CxHotZoneStyle
{
    private Rectangle _LTPointsRect;

    private Rectangle _RBPointsRect;
    
    private Color _LightColor;

    private Color _ShadowColor;

    public cxXPTaskBarStyle(SplitterEx owner) : base(owner)
    {
        _LightColor = Color.White;
        _ShadowColor = SystemColors.ButtonShadow;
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

    /// <summary>
    /// For left/right directions the strip is Left + 7 pixels wide and SizePercent of the bounds
    /// height long, centered on that height. With bounds at 0,0, height 200 and SizePercent 50,
    /// size is 100, indent is 50 and HotZoneRect is (0, 50, 7, 100). The indent is computed from
    /// the height alone, not added to bounds.Top.
    /// </summary>
    public override Rectangle CalculateHotZoneRect(Rectangle bounds)
    {
        Rectangle rect = bounds;
        int size;
        int indent;
        switch (this.SplitterDirection())
        {
            case CxSplitterDirection.cxsdLeftToRight:
            case CxSplitterDirection.cxsdRightToLeft:
                rect.Width = rect.Left + 8 - 1;
                size = (rect.Bottom - rect.Top) * SizePercent / 100;
                indent = (rect.Bottom - rect.Top) / 2 - size / 2;
                this.HotZoneRect = new Rectangle(rect.Left, indent, rect.Width, size);
                // For a 7-pixel strip at Left 0 the halves are 3 pixels wide: the first starts at
                // x 1, the second at Right / 2 + 1 = 4 and 2 pixels lower, so their dots
                // alternate.
                this._LTPointsRect = new Rectangle(this.HotZoneRect.Left + 1, this.HotZoneRect.Top, this.HotZoneRect.Width / 2, this.HotZoneRect.Height);
                this._RBPointsRect = new Rectangle(this.HotZoneRect.Right / 2 + 1, this.HotZoneRect.Top + 2, this.HotZoneRect.Width / 2, this.HotZoneRect.Height);
                break;
            default:
                // Other directions mirror this: the strip is Top + 7 pixels tall and centered on
                // the bounds width, and the second half starts 2 pixels further right.
                rect.Height = rect.Top + 8 - 1;
                size = (rect.Right - rect.Left) * SizePercent / 100;
                indent = (rect.Right - rect.Left) / 2 - size / 2;
                this.HotZoneRect = new Rectangle(indent, rect.Top, size, rect.Height);
                this._LTPointsRect = new Rectangle(this.HotZoneRect.Left, this.HotZoneRect.Top + 1, this.HotZoneRect.Width, this.HotZoneRect.Height / 2);
                this._RBPointsRect = new Rectangle(this.HotZoneRect.Left + 2, this.HotZoneRect.Height / 2 + 1, this.HotZoneRect.Width + 2, this.HotZoneRect.Height / 2);
                break;
        }

        return this.HotZoneRect;
    }

    /// <summary>
    /// DrawSplitterDots receives !clicked as its clicked flag, so the unclicked zone is painted
    /// with PaintInnerDot and the clicked one with PaintOuterDot. Both halves use ABetweenPoints 4
    /// and indent 0.
    /// </summary>
    public override Rectangle DrawHotZone(Graphics canvas, Rectangle rect, bool clicked)
    {
        Rectangle result = this.CalculateHotZoneRect(rect);
        this.DrawSplitterDots(canvas, this._LTPointsRect, !clicked, true, _LightColor, _ShadowColor, this.SplitterDirection(), 4, 0);
        this.DrawSplitterDots(canvas, this._RBPointsRect, !clicked, true, _LightColor, _ShadowColor, this.SplitterDirection(), 4, 0);
        return result;
    }

    public void DrawSplitterDots(System.Drawing.Graphics ACanvas, System.Drawing.Rectangle ARect, bool AClicked, bool AFromLeftTop, System.Drawing.Color ALightColor, System.Drawing.Color AShadowColor, RaldaZa.NetExtension.ControlEx.CxSplitterDirection ASplitterDirection, int ABetweenPoints, int AIndent)
    {
        if (AFromLeftTop)
        {
            int I;
            int ACounter;
            switch (ASplitterDirection)
            {
                case CxSplitterDirection.cxsdLeftToRight:
                case CxSplitterDirection.cxsdRightToLeft:
                    ACounter = ARect.Top + ABetweenPoints;
                    I = ARect.Top + ABetweenPoints;
                    while (I <= ARect.Bottom - ABetweenPoints)
                    {
                        if (I == ACounter && I + ABetweenPoints <= ARect.Bottom)
                        {
                            if (!AClicked)
                            this.PaintOuterDot(ACanvas, ALightColor, AShadowColor, ARect.Left + AIndent,
                                               I);
                            else
                            this.PaintInnerDot(ACanvas, ALightColor, AShadowColor, ARect.Left + AIndent,
                                               I);
                            ACounter = ACounter + ABetweenPoints + 2;
                        }
                        ++I;
                    }
                    break;
                case CxSplitterDirection.cxsdTopToBottom:
                case CxSplitterDirection.cxsdBottomToTop:
                    // Same walk along x between Left and Right, with AIndent added to Top.
                    ACounter = ARect.Left + ABetweenPoints;
                    I = ARect.Left + ABetweenPoints;
                    while (I <= ARect.Right - ABetweenPoints)
                    {
                        if (I == ACounter && I + ABetweenPoints <= ARect.Right)
                        {
                            if (!AClicked)
                            this.PaintOuterDot(ACanvas, ALightColor, AShadowColor, I,
                                               ARect.Top + AIndent);
                            else
                            this.PaintInnerDot(ACanvas, ALightColor, AShadowColor, I,
                                               ARect.Top + AIndent);
                            ACounter = ACounter + ABetweenPoints + 2;
                        }
                        ++I;
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// The light square is painted first, then the shadow square one pixel right and down over it,
    /// leaving only a light L on the top-left edge.
    /// </summary>
    public void PaintOuterDot(System.Drawing.Graphics ACanvas, System.Drawing.Color ALightColor, System.Drawing.Color AShadowColor, int X, int Y)
    {
        System.Drawing.Brush ABrush = new SolidBrush(ALightColor);
        ACanvas.FillRectangle(ABrush, new Rectangle(X, Y, 2, 2));

        System.Drawing.Brush InBrush = new SolidBrush(AShadowColor);
        ACanvas.FillRectangle(InBrush, new Rectangle(X + 1, Y + 1, 2, 2));
    }

    /// <summary>
    /// Reverse order: the light square goes one pixel right and down, and the shadow square at X, Y
    /// covers part of it, leaving a light L on the bottom-right edge.
    /// </summary>
    public void PaintInnerDot(System.Drawing.Graphics ACanvas, System.Drawing.Color ALightColor, System.Drawing.Color AShadowColor, int X, int Y)
    {
        System.Drawing.Brush ABrush = new SolidBrush(ALightColor);
        ACanvas.FillRectangle(ABrush, new Rectangle(X + 1, Y + 1, 2, 2));

        System.Drawing.Brush InBrush = new SolidBrush(AShadowColor);
        ACanvas.FillRectangle(InBrush, new Rectangle(X, Y, 2, 2));
    }
}
}
