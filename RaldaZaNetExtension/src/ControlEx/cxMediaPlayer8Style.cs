/*
 * Paints a splitter hot zone in four orientations: a narrow tab holding two strips of embossed
 * dots, with a small framed arrow between them. CalculateHotZoneRect sizes the tab from the bounds
 * and SizePercent and stores it in HotZoneRect. It also splits the tab along the splitter axis
 * into the two dot strips and the arrow box, kept in private fields. DrawHotZone recomputes that
 * layout first, then paints the background, both dot strips, the arrow frame and the arrow, in
 * that order. Anything that reads those fields must therefore run after CalculateHotZoneRect. The
 * four color properties feed every stage, and the clicked flag changes the background lines, dot
 * shading and frame shading.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace RaldaZa.NetExtension.ControlEx
{
    public class cxMediaPlayer8Style : CxHotZoneStyle
    {
        /// <summary>
        /// Dot strip between the tab's leading margin and the arrow box. It is set only by
        /// CalculateHotZoneRect, so it holds stale or empty geometry until that method has run.
        /// </summary>
        private Rectangle _LTPointsRect;
        /// <summary>
        /// Dot strip between the arrow box and the tab's trailing margin, the same size as
        /// _LTPointsRect.
        /// </summary>
        private Rectangle _RBPointsRect;
        /// <summary>
        /// Box 7 wide by 19 tall for LeftToRight/RightToLeft, 19 by 7 otherwise. DrawArrowRect
        /// frames it and DrawHotZoneArrow draws the chevron inside it.
        /// </summary>
        private Rectangle _ArrowRect;
        /// <summary>
        /// Chevron color used whenever DrawHotZoneArrow is not asked for the highlighted, unclicked
        /// look.
        /// </summary>
        private Color _ArrowColor;
        private Color _ArrowHighlightColor;
        /// <summary>
        /// Light and shadow colors are shared by the background outline, both dot kinds and the
        /// arrow frame.
        /// </summary>
        private Color _LightColor;
        private Color _ShadowColor;

        /// <summary>
        /// Colors start from SystemColors, so the tab follows the current system palette until the
        /// properties are assigned.
        /// </summary>
        public cxMediaPlayer8Style(SplitterEx owner) : base(owner)
        {
            _ArrowColor = SystemColors.WindowText;
            _ArrowHighlightColor = SystemColors.Window;
            _LightColor = SystemColors.Window;
            _ShadowColor = SystemColors.ButtonShadow;
        }

        public Color ArrowColor
        {
            get { return _ArrowColor; }
            set { _ArrowColor = value; }
        }

        public Color ArrowHighlightColor
        {
            get { return _ArrowHighlightColor; }
            set { _ArrowHighlightColor = value; }
        }

        public Color LightColor
        {
            get { return _LightColor; }
            set { _LightColor = value; }
        }

        public Color ShadowColor
        {
            get { return _ShadowColor; }
            set { _ShadowColor = value; }
        }

        /// <summary>
        /// Chooses the axis from SplitterDirection(): LeftToRight and RightToLeft lay the tab out
        /// vertically, every other value lays it out horizontally. Sets HotZoneRect and the three
        /// layout fields as a side effect, and returns HotZoneRect.
        /// </summary>
        public override Rectangle CalculateHotZoneRect(Rectangle bounds)
        {
            Rectangle paramRectangle = bounds;
            int w, x, pointX, maxH;
            CxSplitterDirection sd = SplitterDirection();
            if (sd == CxSplitterDirection.cxsdLeftToRight || sd == CxSplitterDirection.cxsdRightToLeft)
            {
                // Thickness becomes Left + 7, so bounds starting at x = 0 give a 7-pixel-wide tab,
                // matching the 7-pixel arrow box.
                paramRectangle.Width = paramRectangle.Left + 8 - 1;
                // Example: Height 200 with SizePercent 50 gives w = 100 and x = 100 - 50 = 50, so
                // the tab is (Left, 50, 7, 100). Centering uses only the height, so x is measured
                // from 0, not from bounds.Top.
                w = paramRectangle.Height * SizePercent / 100;
                x = (paramRectangle.Bottom - paramRectangle.Top) / 2 - w / 2;
                HotZoneRect = new Rectangle(paramRectangle.Left, x, paramRectangle.Width, w);
            }
            else
            {
                // Same layout transposed: thickness Top + 7, length a SizePercent share of the
                // width, centered on Width / 2.
                paramRectangle.Height = paramRectangle.Top + 8 - 1;
                w = (paramRectangle.Right - paramRectangle.Left) * SizePercent / 100;
                x = (paramRectangle.Right - paramRectangle.Left) / 2 - w / 2;
                HotZoneRect = new Rectangle(x, paramRectangle.Top, w, paramRectangle.Height);
            }
            maxH = 4;
            // maxH is the margin at each end of the tab. The length left after both margins and
            // the 19-pixel arrow is split between the two dot strips. With w = 100, pointX = (100
            // - 8 - 19) / 2 = 36, giving 4 + 36 + 19 + 36 + 4 = 99 pixels; integer division drops
            // the odd pixel. If pointX is below 6, DrawSplitterDots' loop has no room and those
            // strips stay empty.
            pointX = (w - maxH * 2 - 19) / 2;
            if (sd == CxSplitterDirection.cxsdLeftToRight || sd == CxSplitterDirection.cxsdRightToLeft)
            {
                // Strips span the full tab width. The arrow box starts where the first strip ends.
                // For a tab at y = 50 with pointX 36, the first strip covers 54 to 90, the arrow
                // 90 to 109, and the second strip starts at 150 - 4 - 36 = 110.
                _LTPointsRect = new Rectangle(HotZoneRect.Left, HotZoneRect.Top + maxH, HotZoneRect.Width, pointX);
                _RBPointsRect = new Rectangle(HotZoneRect.Left, HotZoneRect.Bottom - maxH - pointX, HotZoneRect.Width, pointX);
                _ArrowRect = new Rectangle(HotZoneRect.Left, HotZoneRect.Top + pointX + maxH, 7, 19);
            }
            else
            {
                // Transposed layout: the strips span the full tab height and sit side by side
                // along x, with the 19 by 7 arrow box between them.
                _LTPointsRect = new Rectangle(HotZoneRect.Left + maxH, HotZoneRect.Top, pointX, HotZoneRect.Height);
                _RBPointsRect = new Rectangle(HotZoneRect.Right - maxH - pointX, HotZoneRect.Top, pointX, HotZoneRect.Height);
                _ArrowRect = new Rectangle(HotZoneRect.Left + pointX + maxH, HotZoneRect.Top, 19, 7);
            }
            return HotZoneRect;
        }

        public override Rectangle DrawHotZone(Graphics canvas, Rectangle rect, bool clicked)
        {
            // Recalculating first is required because every drawing step below reads HotZoneRect
            // or the layout fields that this call refreshes.
            Rectangle ret = CalculateHotZoneRect(rect);

            // Highlighted is passed as false here and to the arrow, so the chevron is always drawn
            // in ArrowColor from this path.
            DrawBackground(canvas, this.HotZoneRect, false, clicked);
            // Spacing 3 and indent 3 place a dot every 5 pixels, 3 pixels in from the tab's left
            // or top edge.
            DrawSplitterDots(canvas, _LTPointsRect, clicked, true, _LightColor, _ShadowColor, SplitterDirection(), 3, 3);
            DrawSplitterDots(canvas, _RBPointsRect, clicked, true, _LightColor, _ShadowColor, SplitterDirection(), 3, 3);
            DrawArrowRect(canvas, _ArrowRect, false, clicked);
            DrawHotZoneArrow(canvas, _ArrowRect, false, clicked, this.ArrowColor, this.ArrowHighlightColor, this.SplitterDirection());

            return ret;
        }

        /// <summary>
        /// Frames the arrow box with shadow on the top and left and light on the right and bottom.
        /// When clicked, the two colors swap sides.
        /// </summary>
        private void DrawArrowRect(Graphics canvas, Rectangle rect, bool highlighted, bool clicked)
        {
            if (!clicked)
            {
                DrawBounds(canvas, rect, ShadowColor, LightColor);
            }
            else
            {
                DrawBounds(canvas, rect, LightColor, ShadowColor);
            }
        }

        /// <summary>
        /// Draws a small chevron as four pairs of short lines mirrored about the box's center line.
        /// The tip points toward larger x for LeftToRight, smaller x for RightToLeft, larger y for
        /// TopToBottom and smaller y for BottomToTop. Any other direction draws nothing.
        /// </summary>
        public void DrawHotZoneArrow(Graphics ACanvas, Rectangle ARect, bool AHighlighted, bool AClicked, Color ArrowColor, Color ArrowHighlightColor, CxSplitterDirection ASplitterDirection)
        {
            int OffSet, OutsideWid = 0;
            int HalfWid;
            Color ArrowFillColor;

            // ArrowHighlightColor is used only when highlighted is true and clicked is false; a
            // click always falls back to ArrowColor.
            if (!AHighlighted || AClicked)
                ArrowFillColor = ArrowColor;
            else
                ArrowFillColor = ArrowHighlightColor;

            if (ASplitterDirection == CxSplitterDirection.cxsdLeftToRight || ASplitterDirection == CxSplitterDirection.cxsdRightToLeft)
            {
                // The center line comes from the box's long side. An odd 19 is reduced to 18,
                // giving OutsideWid = 18 / 2 + 1 = 10, so the chevron is centered on Top + 10 (or
                // Left + 10 in the transposed case).
                HalfWid = ARect.Height;
                if (HalfWid % 2 != 0) HalfWid--;
                OutsideWid = HalfWid / 2 + 1;
            }
            else
            {
                HalfWid = ARect.Width;
                if (HalfWid % 2 != 0) HalfWid--;
                OutsideWid = HalfWid / 2 + 1;
            }
            switch (ASplitterDirection)
            {
                case CxSplitterDirection.cxsdLeftToRight:
                    // Row i sits i pixels above and below the center. Its x span moves left by i:
                    // 4..6, 3..5, 2..4, then 2..3 for the trimmed last row. The result is a ">"
                    // whose tip is the center row. At i = 0 both calls draw the same line.
                    for (int i = 0; i <= 3; i++)
                    {
                        // OffSet shortens only the outermost row pair by one pixel at its inner
                        // end, softening the chevron's arms.
                        if (i == 3)
                            OffSet = 1;
                        else
                            OffSet = 0;
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + 4 - i + OffSet, ARect.Top + OutsideWid - i), new Point(ARect.Left + 6 - i, ARect.Top + OutsideWid - i));
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + 4 - i + OffSet, ARect.Top + OutsideWid + i), new Point(ARect.Left + 6 - i, ARect.Top + OutsideWid + i));
                    }
                    break;
                case CxSplitterDirection.cxsdRightToLeft:
                    // Mirror of the previous case: spans run 2..4, 3..5, 4..6, then 5..6. Outer
                    // rows move right, so the tip points left.
                    for (int i = 0; i <= 3; i++)
                    {
                        if (i == 3)
                            OffSet = -1;
                        else
                            OffSet = 0;
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + 2 + i, ARect.Top + OutsideWid - i), new Point(ARect.Left + 4 + i + OffSet, ARect.Top + OutsideWid - i));
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + 2 + i, ARect.Top + OutsideWid + i), new Point(ARect.Left + 4 + i + OffSet, ARect.Top + OutsideWid + i));
                    }
                    break;
                case CxSplitterDirection.cxsdTopToBottom:
                    // Transposed LeftToRight: rows become columns at Left + OutsideWid ± i, and
                    // the tip is at the larger y.
                    for (int i = 0; i <= 3; i++)
                    {
                        if (i == 3)
                            OffSet = 1;
                        else
                            OffSet = 0;

                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + OutsideWid - i, ARect.Top + 4 - i + OffSet), new Point(ARect.Left + OutsideWid - i, ARect.Top + 6 - i));
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + OutsideWid + i, ARect.Top + 4 - i + OffSet), new Point(ARect.Left + OutsideWid + i, ARect.Top + 6 - i));
                    }
                    break;
                case CxSplitterDirection.cxsdBottomToTop:
                    // Transposed RightToLeft: the columns' y spans move down as i grows, so the
                    // tip points up.
                    for (int i = 0; i <= 3; i++)
                    {
                        if (i == 3)
                            OffSet = -1;
                        else
                            OffSet = 0;
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + OutsideWid - i, ARect.Top + 2 + i), new Point(ARect.Left + OutsideWid - i, ARect.Top + 4 + i + OffSet));
                        DrawCanvasLine(ACanvas, ArrowFillColor, new Point(ARect.Left + OutsideWid + i, ARect.Top + 2 + i), new Point(ARect.Left + OutsideWid + i, ARect.Top + 4 + i + OffSet));
                    }
                    break;
            }
        }

        /// <summary>
        /// System.Drawing Rectangle treats Right and Bottom as one past the last interior pixel.
        /// Lines drawn at those coordinates therefore sit just outside, and a 7 by 19 box is framed
        /// across 8 by 20 pixels. The top-right and bottom-right corner pixels are not drawn.
        /// </summary>
        private void DrawBounds(Graphics canvas, Rectangle bounds, Color upperLeftColor, Color lowerRightColor)
        {
            Pen pen = new Pen(upperLeftColor);
            pen.DashStyle = DashStyle.Solid;
            canvas.DrawLine(pen, new Point(bounds.Left, bounds.Top), new Point(bounds.Left, bounds.Bottom));
            canvas.DrawLine(pen, new Point(bounds.Left, bounds.Top), new Point(bounds.Right - 1, bounds.Top));
            
            // The same pen is recolored instead of created again for the second pair of edges.
            pen.Color = lowerRightColor;
            canvas.DrawLine(pen, new Point(bounds.Right, bounds.Top + 1), new Point(bounds.Right, bounds.Bottom - 1));
            canvas.DrawLine(pen, new Point(bounds.Left + 1, bounds.Bottom), new Point(bounds.Right - 1, bounds.Bottom));
        }
        
        /// <summary>
        /// Outlines the tab in ShadowColor with stepped corners on one end and a square edge on the
        /// opposite end, then adds LightColor lines on the inside. The outline is the same in both
        /// states; the clicked flag selects a different set of light lines. A direction outside the
        /// four cases draws nothing.
        /// </summary>
        public override void DrawBackground(Graphics canvas, Rectangle rect, bool highlighted, bool clicked)
        {
            Pen pen;
            switch (SplitterDirection())
            {
                case CxSplitterDirection.cxsdLeftToRight:
                    pen = new Pen(ShadowColor);
                    // LeftToRight: the left edge is shortened and joined to the top and bottom
                    // edges by two-pixel steps at Left + 1 and Left + 2..4. The right edge runs
                    // the full height.
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Bottom - 4), new Point(rect.Left, rect.Top + 3));
                    canvas.DrawLine(pen, new Point(rect.Right, rect.Bottom), new Point(rect.Right, rect.Top));
                    canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 2), new Point(rect.Left + 1, rect.Bottom - 4));
                    canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 2), new Point(rect.Left + 1, rect.Top + 4));
                    canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 1), new Point(rect.Left + 4, rect.Bottom - 1));
                    canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 1), new Point(rect.Left + 4, rect.Top + 1));
                    canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom), new Point(rect.Right, rect.Bottom));
                    // The top edge runs to Right + 1, one pixel past the right edge line, closing
                    // that corner.
                    canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top), new Point(rect.Right + 1, rect.Top));
                    
                    // Unclicked, the light lines follow the inner left side, the top and both
                    // stepped corners. Clicked, they move to the inner right edge and the lower
                    // corner.
                    pen.Color = LightColor;
                    if (!clicked)
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 4), new Point(rect.Left + 1, rect.Top + 3));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 2), new Point(rect.Left + 2, rect.Top + 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 2), new Point(rect.Left + 4, rect.Top + 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top + 1), new Point(rect.Right, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 2, rect.Bottom - 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 4, rect.Bottom - 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom - 1), new Point(rect.Left + 5, rect.Bottom - 1));
                    }
                    else
                    {
                        canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Bottom - 1), new Point(rect.Right - 1, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 4, rect.Bottom - 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom - 1), new Point(rect.Left + 7, rect.Bottom - 1));
                    }
                    break;
                case CxSplitterDirection.cxsdRightToLeft:
                    pen = new Pen(ShadowColor);
                    // RightToLeft mirrors the outline: the steps sit on the right end and the left
                    // edge runs the full height. The top edge reaches Left - 1.
                    canvas.DrawLine(pen, new Point(rect.Right, rect.Bottom - 4), new Point(rect.Right, rect.Top + 3));
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Bottom), new Point(rect.Left, rect.Top));
                    canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Bottom - 2), new Point(rect.Right - 1, rect.Bottom - 4));
                    canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Top + 2), new Point(rect.Right - 1, rect.Top + 4));
                    canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Bottom - 1), new Point(rect.Right - 4, rect.Bottom - 1));
                    canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Top + 1), new Point(rect.Right - 4, rect.Top + 1));
                    canvas.DrawLine(pen, new Point(rect.Right - 4, rect.Bottom), new Point(rect.Left, rect.Bottom));
                    canvas.DrawLine(pen, new Point(rect.Right - 3, rect.Top), new Point(rect.Left - 1, rect.Top));
                    
                    pen.Color = LightColor;
                    if (!clicked)
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 1), new Point(rect.Left + 1, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 1), new Point(rect.Left + 4, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top + 2), new Point(rect.Left + 6, rect.Top + 2));
                    }
                    else
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 3, rect.Top + 1), new Point(rect.Left + 4, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top + 2), new Point(rect.Left + 6, rect.Top + 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 5, rect.Top + 2), new Point(rect.Left + 5, rect.Top + 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 6, rect.Top + 4), new Point(rect.Left + 6, rect.Bottom - 3));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 1), new Point(rect.Left + 4, rect.Bottom - 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom - 2), new Point(rect.Left + 6, rect.Bottom - 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 5, rect.Bottom - 2), new Point(rect.Left + 5, rect.Bottom - 4));
                    }
                    break;
                // TopToBottom: the stepped corners are at the top. The left and right edges start
                // at Top + 4, and the right edge extends to Bottom + 1.
                case CxSplitterDirection.cxsdTopToBottom:
                    pen = new Pen(ShadowColor);
                    canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top), new Point(rect.Right - 3, rect.Top));
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Bottom), new Point(rect.Right, rect.Bottom));
                    canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 1), new Point(rect.Left + 4, rect.Top + 1));
                    canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Top + 1), new Point(rect.Right - 4, rect.Top + 1));
                    canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 2), new Point(rect.Left + 1, rect.Top + 4));
                    canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Top + 2), new Point(rect.Right - 1, rect.Top + 4));
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Top + 4), new Point(rect.Left, rect.Bottom));
                    canvas.DrawLine(pen, new Point(rect.Right, rect.Top + 4), new Point(rect.Right, rect.Bottom + 1));
                    
                    pen.Color = LightColor;
                    if (!clicked)
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Top + 1), new Point(rect.Right - 3, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Top + 2), new Point(rect.Right - 4, rect.Top + 2));
                        canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Top + 2), new Point(rect.Right - 2, rect.Top + 4));
                        canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Top + 4), new Point(rect.Right - 1, rect.Bottom));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 2), new Point(rect.Left + 4, rect.Top + 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 2), new Point(rect.Left + 2, rect.Top + 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 4), new Point(rect.Left + 1, rect.Top + 5));
                    }
                    else
                    {
                        // Clicked: a full-width light line just inside the bottom edge, plus short
                        // segments at the upper-left step.
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 1), new Point(rect.Right - 1, rect.Bottom - 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Top + 2), new Point(rect.Left + 2, rect.Top + 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 4), new Point(rect.Left + 1, rect.Top + 7));
                    }
                    break;
                // BottomToTop: the stepped corners are at the bottom. The right edge runs from
                // Bottom - 3 to Top - 1, one pixel above the top line.
                case CxSplitterDirection.cxsdBottomToTop:
                    pen = new Pen(ShadowColor);
                    canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom), new Point(rect.Right - 3, rect.Bottom));
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Top), new Point(rect.Right, rect.Top));
                    canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 1), new Point(rect.Left + 4, rect.Bottom - 1));
                    canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Bottom - 1), new Point(rect.Right - 4, rect.Bottom - 1));
                    canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 2), new Point(rect.Left + 1, rect.Bottom - 4));
                    canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Bottom - 2), new Point(rect.Right - 1, rect.Bottom - 4));
                    canvas.DrawLine(pen, new Point(rect.Left, rect.Bottom - 4), new Point(rect.Left, rect.Top));
                    canvas.DrawLine(pen, new Point(rect.Right, rect.Bottom - 3), new Point(rect.Right, rect.Top - 1));
                    
                    pen.Color = LightColor;
                    if (!clicked)
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Top + 1), new Point(rect.Right - 1, rect.Top + 1));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 2, rect.Bottom - 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 4), new Point(rect.Left + 1, rect.Bottom - 7));
                    }
                    else
                    {
                        canvas.DrawLine(pen, new Point(rect.Left + 4, rect.Bottom - 1), new Point(rect.Right - 3, rect.Bottom - 1));
                        canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Bottom - 2), new Point(rect.Right - 4, rect.Bottom - 2));
                        canvas.DrawLine(pen, new Point(rect.Right - 2, rect.Bottom - 2), new Point(rect.Right - 2, rect.Bottom - 4));
                        canvas.DrawLine(pen, new Point(rect.Right - 1, rect.Bottom - 4), new Point(rect.Right - 1, rect.Top));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 4, rect.Bottom - 2));
                        canvas.DrawLine(pen, new Point(rect.Left + 2, rect.Bottom - 2), new Point(rect.Left + 2, rect.Bottom - 4));
                        canvas.DrawLine(pen, new Point(rect.Left + 1, rect.Bottom - 4), new Point(rect.Left + 1, rect.Bottom - 5));
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws a row of embossed dots along the strip's long axis: vertical for
        /// LeftToRight/RightToLeft, horizontal for TopToBottom/BottomToTop. Each dot occupies a 3
        /// by 3 pixel area.
        /// </summary>
        public void DrawSplitterDots(Graphics ACanvas, Rectangle ARect, bool AClicked, bool AFromLeftTop,
            Color ALightColor, Color AShadowColor, CxSplitterDirection ASplitterDirection, int ABetweenPoints, int AIndent)
        {
            // When AFromLeftTop is false, or the direction matches none of the four values, the
            // method draws nothing.
            if (AFromLeftTop)
            {
                if (ASplitterDirection == CxSplitterDirection.cxsdLeftToRight || ASplitterDirection == CxSplitterDirection.cxsdRightToLeft)
                {
                    int Index, NowIndex;
                    NowIndex = ARect.Top + ABetweenPoints;
                    // Index walks every pixel position, but a dot is painted only when it reaches
                    // NowIndex. For a strip from 54 to 90 with spacing 3, Index runs 57..87 and
                    // dots land at 57, 62, 67, 72, 77, 82 and 87.
                    for (Index = ARect.Top + ABetweenPoints; Index <= ARect.Bottom - ABetweenPoints; Index++)
                    {
                        if (Index == NowIndex)
                        {
                            // Because the loop already stops at Bottom - ABetweenPoints, this
                            // check holds on every reached index.
                            if (Index + ABetweenPoints <= ARect.Bottom)
                            {
                                if (!AClicked)
                                    PaintOuterDot(ACanvas, ALightColor, AShadowColor, ARect.Left + AIndent, Index);
                                else
                                    PaintInnerDot(ACanvas, ALightColor, AShadowColor, ARect.Left + AIndent, Index);
                                // The next dot is ABetweenPoints + 2 pixels further on: 5 pixels
                                // with the spacing DrawHotZone passes.
                                NowIndex = ((NowIndex + ABetweenPoints) + 2);
                            }
                        }
                    }
                }
                else if (ASplitterDirection == CxSplitterDirection.cxsdTopToBottom || ASplitterDirection == CxSplitterDirection.cxsdBottomToTop)
                {
                    int Index, NowIndex;
                    NowIndex = ARect.Left + ABetweenPoints;
                    // Same stepping along x, with dots placed AIndent pixels below the strip's
                    // top.
                    for (Index = ARect.Left + ABetweenPoints; Index <= ARect.Right - ABetweenPoints; Index++)
                    {
                        if (Index == NowIndex)
                        {
                            if (Index + ABetweenPoints <= ARect.Right)
                            {
                                if (!AClicked)
                                    PaintOuterDot(ACanvas, ALightColor, AShadowColor, Index, ARect.Top + AIndent);
                                else
                                    PaintInnerDot(ACanvas, ALightColor, AShadowColor, Index, ARect.Top + AIndent);
                                NowIndex = ((NowIndex + ABetweenPoints) + 2);
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// The light square is drawn at (X, Y) and the shadow square one pixel down-right over it,
        /// so the shared pixel takes the shadow color.
        /// </summary>
        public void PaintOuterDot(Graphics ACanvas, Color ALightColor, Color AShadowColor, int X, int Y)
        {
            Brush LightBrush = new SolidBrush(ALightColor);
            ACanvas.FillRectangle(LightBrush, new Rectangle(X, Y, 2, 2));
            Brush ShadowBrush = new SolidBrush(AShadowColor);
            ACanvas.FillRectangle(ShadowBrush, new Rectangle(X + 1, Y + 1, 2, 2));
        }

        /// <summary>
        /// The inverse of PaintOuterDot: light is offset down-right and shadow sits at (X, Y).
        /// Shadow is still painted last, so the shared pixel (X + 1, Y + 1) is shadow-colored.
        /// </summary>
        public void PaintInnerDot(Graphics ACanvas, Color ALightColor, Color AShadowColor, int X, int Y)
        {
            Brush LightBrush = new SolidBrush(ALightColor);
            ACanvas.FillRectangle(LightBrush, new Rectangle(X + 1, Y + 1, 2, 2));
            Brush ShadowBrush = new SolidBrush(AShadowColor);
            ACanvas.FillRectangle(ShadowBrush, new Rectangle(X, Y, 2, 2));
        }

        /// <summary>
        /// Each chevron segment is drawn with a new 1-pixel pen of the given color set to
        /// DashStyle.Dash.
        /// </summary>
        public void DrawCanvasLine(Graphics ACanvas, Color AColor, Point AFromPoint, Point AToPoint)
        {
            Pen CanvasPen = new Pen(AColor);
            CanvasPen.DashStyle = DashStyle.Dash;
            ACanvas.DrawLine(CanvasPen, AFromPoint, AToPoint);
        }
    }
}
