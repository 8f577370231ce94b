using System.Windows.Forms;

namespace RaldaZa.NetExtension.CalcEngine
{
    /// <summary>
    /// Values are implicit, so inserting or reordering a member renumbers every token after it.
    /// </summary>
    internal enum TKID
    {
        // Operators
        GT,         ///< '>'
        LT,         ///< '<'
        GE,         ///< '>='
        LE,         ///< '<='
        EQ,         ///< '='
        NE,         ///< '<>'
        ADD,        ///< '+'
        SUB,        ///< '-'
        MUL,        ///< '*'
        DIV,        ///< '/'  => 123/456, 相当于 cast(lhs as float) / cast(rhs as float)
        DIVINT,     ///< '\'  => 123\456, 相当于 cast(lhs as int) / cast(rhs as int)
        MOD,        ///< '%'  => 取模,现仅支持int
        POWER,      ///< '^'
        // Grouping
        OPEN,       ///< '('
        CLOSE,      ///< ')'
        END,        ///< zero terminator
        COMMA,      ///< ','
        PERIOD,     ///< '.'
        // Extended
        ATOM        ///< Atom
    };

    /// <summary>
    /// Groups tokens by operator family, so ADD and SUB both fall under ADDSUB and the comparison
    /// tokens fall under COMPARE.
    /// </summary>
    internal enum TKTYPE
    {
        COMPARE,    ///< Compare operators
        ADDSUB,     ///< Add/Subtract operators
        MULDIV,     ///< Multiply/Divide operators
        POWER,      ///< Power operators
        GROUP,      ///< Grouping operators
        LITERAL,    ///< Literals/Numbers
        IDENTIFIER  ///< Identifiers
    };
}
