using System.Drawing;

namespace RaldaZa.NetExtension.ControlEx
{
    /// <summary>
    /// SplitterEx 热区样式的基类：热区是 Splitter 上居中的一段，长度为 Splitter 长度的 SizePercent%，
    /// 箭头方向由 Splitter 的停靠方式和开合状态决定。
    /// </summary>
    public abstract class CxHotZoneStyle
    {
        private readonly SplitterEx _owner;

        protected CxHotZoneStyle(SplitterEx owner)
        {
            _owner = owner;
            SizePercent = 50;
            Visible = true;
        }

        /// <summary>热区长度占 Splitter 长度的百分比</summary>
        public int SizePercent { get; set; }

        /// <summary>热区是否绘制</summary>
        public bool Visible { get; set; }

        /// <summary>最近一次计算出的热区矩形</summary>
        public Rectangle HotZoneRect { get; protected set; }

        /// <summary>当前热区箭头的方向</summary>
        public CxSplitterDirection SplitterDirection()
        {
            return _owner.CalculateSplitterDirection();
        }

        /// <summary>
        /// 计算热区矩形：左右走向（竖直的 Splitter）时占满宽度、高度取 SizePercent% 并上下居中；
        /// 上下走向时占满高度、宽度取 SizePercent% 并左右居中。
        /// </summary>
        public virtual Rectangle CalculateHotZoneRect(Rectangle bounds)
        {
            CxSplitterDirection sd = SplitterDirection();
            if (sd == CxSplitterDirection.cxsdLeftToRight || sd == CxSplitterDirection.cxsdRightToLeft)
            {
                int size = bounds.Height * SizePercent / 100;
                HotZoneRect = new Rectangle(bounds.Left, bounds.Top + (bounds.Height - size) / 2, bounds.Width, size);
            }
            else
            {
                int size = bounds.Width * SizePercent / 100;
                HotZoneRect = new Rectangle(bounds.Left + (bounds.Width - size) / 2, bounds.Top, size, bounds.Height);
            }
            return HotZoneRect;
        }

        /// <summary>绘制热区，返回热区矩形</summary>
        public abstract Rectangle DrawHotZone(Graphics canvas, Rectangle rect, bool clicked);

        /// <summary>绘制热区背景：以 Splitter 的背景色填充</summary>
        public virtual void DrawBackground(Graphics canvas, Rectangle rect, bool highlighted, bool clicked)
        {
            using (SolidBrush brush = new SolidBrush(_owner.BackColor))
            {
                canvas.FillRectangle(brush, rect);
            }
        }
    }
}
