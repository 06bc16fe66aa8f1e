' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' to be had here: only the members this program calls. Format hands on to Microsoft.VisualBasic,
' and the twip conversions use the screen's real resolution (1440 twips to the inch).
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        Public Function TwipsPerPixelX() As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(System.IntPtr.Zero)
                Return 1440 / g.DpiX
            End Using
        End Function

        Public Function TwipsPerPixelY() As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(System.IntPtr.Zero)
                Return 1440 / g.DpiY
            End Using
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        Public Function FontChangeBold(ByVal CurrentFont As System.Drawing.Font, ByVal Bold As Boolean) As System.Drawing.Font
            If Bold Then Return New System.Drawing.Font(CurrentFont, CurrentFont.Style Or System.Drawing.FontStyle.Bold)
            Return New System.Drawing.Font(CurrentFont, CurrentFont.Style And Not System.Drawing.FontStyle.Bold)
        End Function
    End Module
End Namespace
