// Stands in for the Revit host API's UI types (Autodesk.Revit.UI): external events and selection filters.
using System;

namespace Autodesk.Revit.UI
{
    /// <summary>The Revit application as the UI sees it; handed to external event handlers.</summary>
    public class UIApplication { }

    /// <summary>Code that Revit runs in its API context when an external event is raised.</summary>
    public interface IExternalEventHandler
    {
        void Execute(UIApplication app);
        string GetName();
    }

    /// <summary>An event that runs its handler inside the Revit API context.</summary>
    public class ExternalEvent
    {
        private ExternalEvent() { }

        public static ExternalEvent Create(IExternalEventHandler handler)
        {
            if (handler == null) throw new ArgumentNullException(nameof(handler));
            return new ExternalEvent();
        }
    }
}

namespace Autodesk.Revit.UI.Selection
{
    /// <summary>Decides which elements and references a user may pick.</summary>
    public interface ISelectionFilter
    {
        bool AllowElement(Autodesk.Revit.DB.Element elem);
        bool AllowReference(Autodesk.Revit.DB.Reference reference, Autodesk.Revit.DB.XYZ position);
    }
}
