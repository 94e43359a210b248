''' <summary>General arithmetic shared by the screens.</summary>
Public Module CommFuncs
    ''' <summary>a / b, or 0 when b is 0.</summary>
    Public Function calcDiv(ByVal a As Double, ByVal b As Double) As Double
        If b = 0 Then Return 0
        Return a / b
    End Function

    ''' <summary>The same division as calcDiv.</summary>
    Public Function Calc_Divide(ByVal a As Double, ByVal b As Double) As Double
        Return calcDiv(a, b)
    End Function
End Module
