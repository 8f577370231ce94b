' Written for 008: the shared values CustomRebarFun's rebar matching and RecoBeamRebar read. The
' elevation patterns are what matchRebarValue turns into a number (CDbl of the match); the message
' texts are hidden and hold no text; the message caption is the library's.
Namespace CxFmLib
    Partial Public Class CustomRebarFun
        ''' <summary>An elevation written with a decimal point, e.g. -0.050 or 5.950.</summary>
        Public Const LevelValue As String = "[+-]?\d+\.\d+"
        ''' <summary>An elevation written as a whole number, e.g. -1 or 6.</summary>
        Public Const LevelValuePlus As String = "[+-]?\d+"
        Public Const LevelSymbol As String = ""
        ''' <summary>Largest angle, in degrees, between a rebar note and the span it is matched to.</summary>
        Public Const Angle As Double = 5

        Public Shared ReadOnly Property TipMessageStr As String
            Get
                Return PubModule.g_strPromptTitle
            End Get
        End Property
    End Class
End Namespace
