' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not to
' be had under Mono. It holds only the members that LunaCal calls, under the namespace its files
' import.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        Public Function TabLayout(ByVal ParamArray Args() As Object) As String
            Return Join(Array.ConvertAll(Args, Function(arg) CStr(arg)), vbTab)
        End Function

        Public Function GetItemString(ByVal List As Object, ByVal Index As Integer) As String
            Return List.GetItemText(List.Items(Index))
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return X * 1440 / g.DpiX
            End Using
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return Y * 1440 / g.DpiY
            End Using
        End Function

    End Module

End Namespace
