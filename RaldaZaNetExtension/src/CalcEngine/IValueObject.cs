/*
 * Lets a calc-engine variable supply its current value through a single GetValue call.
 */
using System.Windows.Forms;

namespace RaldaZa.NetExtension.CalcEngine
{
    public interface IValueObject
    {
        /// <summary>
        /// 通过该函数传入个信息，在函数运算时会先调用此函数来获取变量
        /// </summary>
        /// <returns></returns>
        object GetValue();
    }
}
