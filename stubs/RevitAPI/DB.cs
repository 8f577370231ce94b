// Stands in for the Revit host API's database types (Autodesk.Revit.DB): ids, elements, points, references, categories.
namespace Autodesk.Revit.DB
{
    /// <summary>Id of an element in a Revit document; -1 is the invalid id.</summary>
    public class ElementId
    {
        public ElementId(int id) { IntegerValue = id; }
        public int IntegerValue { get; }
    }

    /// <summary>An element of a Revit document.</summary>
    public class Element { }

    /// <summary>A point or vector in model space.</summary>
    public class XYZ { }

    /// <summary>A reference to a piece of geometry (face, edge) picked in a view.</summary>
    public class Reference { }

    /// <summary>Revit's built-in categories, with Revit's own values; only the ones the config files name.</summary>
    public enum BuiltInCategory
    {
        INVALID = -1,
        OST_Walls = -2000011,
        OST_Windows = -2000014,
        OST_Doors = -2000023,
        OST_Floors = -2000032,
        OST_Roofs = -2000035,
        OST_StructuralFoundation = -2001300,
        OST_StructuralFraming = -2001320,
        OST_StructuralColumns = -2001330,
    }
}

namespace Autodesk.Revit.DB.Structure
{
    /// <summary>A reinforcement bar element.</summary>
    public class Rebar : Element { }
}
