/*
 * Signature for calc-engine functions: takes argument expressions, returns any object result.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace RaldaZa.NetExtension.CalcEngine
{
    public delegate object CalcEngineFunction(List<Expression> parms);
}
