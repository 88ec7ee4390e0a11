' Converts between a signed decimal value in degrees or hours and a DMS structure that holds whole
' units, minutes, seconds and a sign flag. FromDMS checks each field and adds them up. ToDMS
' scales the value to whole tenths of a second, splits that into fields and then checks them. Both
' raise vbObjectError + 1 on a range failure and catch it themselves with a message box; any other
' error is printed and raised again.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class clsDMS
    '-------------------------------------------------------------------------------
    ' clsDMS
    '
    ' Routines for converting between degrees/minutes/seconds and decimal degrees/hours:
    ' ToDMS : Convert Degrees/Hours to DMS
    ' FromDMS : Convert DMS to Degrees/Hours
    '-------------------------------------------------------------------------------

    Friend Function FromDMS(ByRef udtDms As DMS, ByRef blnValid As Boolean) As Double
        ' Convert DMS to Degrees/Hours
        Dim dblDegrees As Double

        On Error GoTo Err_Handler

        ' Check value
        blnValid = True
        If udtDms.intDegreesHours < 0 Then
            Err.Raise(vbObjectError + 1, "clsDMS.FromDMS", "udtDms.intDegreeshours out of range: " & _
                      udtDms.intDegreesHours)
        End If
        If udtDms.intMinutes < 0 Or udtDms.intMinutes > 59 Then
            Err.Raise(vbObjectError + 1, "clsDMS.FromDMS", "udtDms.intminutes out of range: " & _
                      udtDms.intMinutes)
        End If
        If udtDms.dblSeconds < 0 Or udtDms.dblSeconds >= 60 Then
            Err.Raise(vbObjectError + 1, "clsDMS.FromDMS", "udtDms.intseconds out of range: " & _
                      udtDms.dblSeconds)
        End If

        ' Calculate result
        dblDegrees = udtDms.intDegreesHours + udtDms.intMinutes / 60 + udtDms.dblSeconds / 3600
        ' blnSign False marks a negative value. Example: 12, 30, 36 gives 12 + 0.5 + 0.01 = 12.51,
        ' or -12.51 when the sign is False.
        If Not udtDms.blnSign Then dblDegrees = -dblDegrees

        FromDMS = dblDegrees

        Exit Function
Err_Handler:
        ' A range error is shown and clears blnValid, and the result stays 0. Other errors are
        ' printed and raised again.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description & _
                   vbNewLine & "Data from last saved location corrupted or missing. Loading default location.")
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Source, Err.Description))
            Err.Raise(Err.Number)
        End If
        FromDMS = dblDegrees
    End Function

    Friend Sub ToDMS(ByRef dblX As Double, ByRef udtDms As DMS, Optional ByRef blnSecs As Boolean = True)
        ' Convert Degrees/Hours to DMS
        ' If blnSecs is true, round values to nearest tenth of a second, otherwise
        ' round to nearest minute
        Dim intX As Integer

        On Error GoTo Err_Handler

        ' Keeps dblX * 36000 within the range CInt accepts: 59652 * 36000 = 2,147,472,000, which
        ' is below 2,147,483,647.
        If Math.Abs(dblX) > 59652 Then
            Err.Raise(vbObjectError + 1, "clsDMS.ToDMS", "dblX out of range: " & _
                CStr(dblX))
        End If

        ' Convert dblX to units of 36000 * degrees/hours
        intX = CInt(Fix(dblX * 36000 + Math.Sign(dblX) * 0.5))
        ' intX counts tenths of a second and is rounded half away from zero by a signed 0.5 before
        ' Fix. For example, 12.51 gives 450360 and 12 whole units.
        udtDms.intDegreesHours = CShort(Int(Math.Abs(intX / 36000)))
        If blnSecs Then
            ' For 450360, Int(750.6) Mod 60 gives 30 minutes, and 450360 Mod 600 / 10 gives 36.0
            ' seconds.
            udtDms.intMinutes = CShort(Int(Math.Abs(intX / 600)) Mod 60)
            udtDms.dblSeconds = (Math.Abs(intX) Mod 600) / 10
        Else
            ' Total minutes are rounded before the units are taken, so a carry reaches them:
            ' 12.9999 gives 779.99 + 0.5, which rounds to 780 minutes, that is 13 units and 0
            ' minutes.
            udtDms.intDegreesHours = CShort(Int(Int(Math.Abs(intX / 600) + 0.5) / 60))
            udtDms.intMinutes = CShort(Int(Math.Abs(intX / 600) + 0.5) Mod 60)
            udtDms.dblSeconds = 0
        End If
        ' The sign comes from the rounded value, so an input that rounds to zero counts as
        ' non-negative.
        udtDms.blnSign = (intX >= 0)

        ' Check value
        If udtDms.intDegreesHours < 0 Then
            Err.Raise(vbObjectError + 1, "clsDMS.ToDMS", ".intDegreeshours out of range: " & _
                udtDms.intDegreesHours)
        End If
        If udtDms.intMinutes < 0 Or udtDms.intMinutes > 59 Then
            Err.Raise(vbObjectError + 1, "clsDMS.ToDMS", ".intminutes out of range: " & _
                udtDms.intMinutes)
        End If
        If udtDms.dblSeconds < 0 Or udtDms.dblSeconds >= 60 Or (Not blnSecs And udtDms.dblSeconds <> 0) Then
            Err.Raise(vbObjectError + 1, "clsDMS.ToDMS", ".intseconds out of range: " & _
                udtDms.dblSeconds)
        End If
        Exit Sub
Err_Handler:
        ' A range error is only shown. The caller gets no flag, and udtDms keeps any fields set
        ' before the check failed.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description & _
                   vbNewLine & "Data from last saved location corrupted or missing. Loading default location.")
        Else
            Debug.Print(TabLayout(Err.Number, Err.Source, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

End Class
