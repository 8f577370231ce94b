// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the state and the properties of the nine
// command-line prompt classes of 017 (message, isAllowNone, DynamicInputType, BasePoint).
namespace MxDrawXLib
{
    public partial class MxDrawUiPrBaseClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrPointClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrEntityClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrIntClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrDoubleClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrDistClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrAngleClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrKeyWordClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
    public partial class MxDrawUiPrStringClass
    {
        internal readonly PromptState St = new PromptState();
        public string message { get => St.Message; set => St.Message = value ?? ""; }
        public bool isAllowNone { get => St.AllowNone; set => St.AllowNone = value; }
        public MCAD_DynamicInputType DynamicInputType { get; set; }
        public MxDrawPoint BasePoint { get => St.BasePoint; set { St.BasePoint = value; St.UseBase = value != null; } }
    }
}
