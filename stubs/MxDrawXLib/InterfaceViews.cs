// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the interop's interface views, each
// object seen as its own IMxDraw* interface (arc.IMxDrawArc is the arc itself).
namespace MxDrawXLib
{
    public partial interface MxDrawEntity { IMxDrawEntity IMxDrawEntity { get; } }
    public partial interface MxDrawArc { IMxDrawArc IMxDrawArc { get; } }
    public partial interface MxDrawPolyline { IMxDrawPolyline IMxDrawPolyline { get; } }
    public partial interface MxDrawCustomEntity { IMxDrawCustomEntity IMxDrawCustomEntity { get; } }

    public partial class MxDrawEntityClass { IMxDrawEntity MxDrawEntity.IMxDrawEntity => this; }
    public partial class MxDrawArcClass { IMxDrawArc MxDrawArc.IMxDrawArc => this; }
    public partial class MxDrawPolylineClass { IMxDrawPolyline MxDrawPolyline.IMxDrawPolyline => this; }
    public partial class MxDrawCustomEntityClass { IMxDrawCustomEntity MxDrawCustomEntity.IMxDrawCustomEntity => this; }
}
