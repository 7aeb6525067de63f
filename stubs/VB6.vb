' STAND-IN for the twips functions of Microsoft.VisualBasic.Compatibility.VB6, the VB6
' compatibility library, which is not on this machine. 1440 twips make an inch, converted at the
' screen's DPI: at 96 DPI one pixel is 15 twips.

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module TwipsConversion

        Private Function Dpi(bHorizontal As Boolean) As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return If(bHorizontal, g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function PixelsToTwipsX(x As Double) As Double
            Return x * 1440 / Dpi(True)
        End Function

        Public Function PixelsToTwipsY(y As Double) As Double
            Return y * 1440 / Dpi(False)
        End Function

        Public Function TwipsToPixelsX(x As Double) As Double
            Return x * Dpi(True) / 1440
        End Function

        Public Function TwipsToPixelsY(y As Double) As Double
            Return y * Dpi(False) / 1440
        End Function

    End Module

End Namespace
