' Lays out every control on the location dialog from fixed design coordinates, scaled by one
' factor taken from the client area, and resets the dialog to one built-in default location.
' MyRedraw runs whenever the form is resized or its visibility changes, and does nothing while the
' form is hidden. Each control gets a location and size from setsize, the same scaled Arial font,
' and a RightToLeft setting taken from blnRtl. Controls inside a group box are placed after the
' group itself, and setsize is given that group's fresh Width rather than the form's.
' cmdDefault_Click asks the user for confirmation unless every field already holds the default,
' then rewrites the fields with blnAllowChange held False.
Option Explicit On

Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scales a 272 by 451 design layout to the current client area. Every control is set on each
    ''' call, so adding a control means adding its own setsize call and property block here.
    ''' </summary>
    Private Sub MyRedraw()
        'Redraw all elements according to screen size

        If Visible = False Then Exit Sub

        'General Resize factor
        Dim dblResize As Double
        ' 272 / 451 is about 0.603, so this test finds which side limits the layout and the whole
        ' form keeps its proportions. For a 544 by 1000 client, 544 < 603, so the factor is 544 /
        ' 272 = 2; for a 600 by 451 client, 600 >= 272, so the factor is 451 / 451 = 1 and the
        ' extra width stays unused.
        If ClientSize.Width < ClientSize.Height * 0.603 Then
            dblResize = ClientSize.Width / 272
        Else
            dblResize = ClientSize.Height / 451
        End If

        'Can't do too small
        If dblResize < 0.1 Then Exit Sub

        'working variables
        Dim loc As System.Drawing.Point
        Dim siz As System.Drawing.Size
        ' One font object is shared by every control, sized 8 points at factor 1. At the smallest
        ' factor allowed above, 0.1, it comes out at 0.8 points, so the guard above also keeps the
        ' font size above zero.
        Dim fontA As New System.Drawing.Font("Arial", 8 * dblResize)

        'Country label
        setsize(8, 10, 73, 17, dblResize, ClientSize.Width, loc, siz)
        ' setsize gets a design x, y, width and height, the factor and a container width, and the
        ' loc and siz it leaves behind are copied onto the control. Top-level controls pass
        ' ClientSize.Width as the container width.
        lblCountry.Location = loc
        lblCountry.Size = siz
        lblCountry.Font = fontA
        ' blnRtl is read again for every control, so a change to it takes effect on the next
        ' redraw without any other step.
        If blnRtl = True Then
            lblCountry.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Country combo
        setsize(89, 8, 145, 22, dblResize, ClientSize.Width, loc, siz)
        cboCountry.Location = loc
        cboCountry.Size = siz
        cboCountry.Font = fontA
        If blnRtl = True Then
            cboCountry.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cboCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'City label
        setsize(8, 40, 73, 17, dblResize, ClientSize.Width, loc, siz)
        lblCity.Location = loc
        lblCity.Size = siz
        lblCity.Font = fontA
        If blnRtl = True Then
            lblCity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblCity.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'City combo
        setsize(89, 38, 145, 22, dblResize, ClientSize.Width, loc, siz)
        cboCity.Location = loc
        cboCity.Size = siz
        cboCity.Font = fontA
        If blnRtl = True Then
            cboCity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cboCity.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Neighborhood label
        setsize(8, 70, 73, 17, dblResize, ClientSize.Width, loc, siz)
        lblNeighborhood.Location = loc
        lblNeighborhood.Size = siz
        lblNeighborhood.Font = fontA
        If blnRtl = True Then
            lblNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Neighborhood combo
        setsize(89, 68, 145, 22, dblResize, ClientSize.Width, loc, siz)
        cboNeighborhood.Location = loc
        cboNeighborhood.Size = siz
        cboNeighborhood.Font = fontA
        If blnRtl = True Then
            cboNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cboNeighborhood.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'DMS
        setsize(8, 98, 73, 17, dblResize, ClientSize.Width, loc, siz)
        optDMS.Location = loc
        optDMS.Size = siz
        optDMS.Font = fontA
        If blnRtl = True Then
            optDMS.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optDMS.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Degrees 
        setsize(89, 98, 129, 17, dblResize, ClientSize.Width, loc, siz)
        optDeg.Location = loc
        optDeg.Size = siz
        optDeg.Font = fontA
        If blnRtl = True Then
            optDeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude group
        setsize(8, 123, 256, 46, dblResize, ClientSize.Width, loc, siz)
        ' The group is placed before its children because the children's setsize calls read
        ' fraLatitude.Width. Moving these lines after the children would lay them out against the
        ' group's previous width.
        fraLatitude.Location = loc
        fraLatitude.Size = siz
        fraLatitude.Font = fontA
        If blnRtl = True Then
            fraLatitude.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraLatitude.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude decimal
        setsize(8, 16, 101, 20, dblResize, fraLatitude.Width, loc, siz)
        ' The decimal box and the degrees box below both start at design point (8, 16) inside the
        ' group, so the decimal and degree-minute-second entries share the same space. Moving one
        ' of them moves it onto the other.
        txtLat.Location = loc
        txtLat.Size = siz
        txtLat.Font = fontA
        If blnRtl = True Then
            txtLat.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLat.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude degree
        setsize(109, 17, 9, 17, dblResize, fraLatitude.Width, loc, siz)
        ' lblLat2 and lblLatSec share design x 109, directly right of the 101-wide decimal box,
        ' which starts at 8 (8 + 101 = 109). Their y of 17 against the boxes' 16 sets the one-line
        ' labels one unit lower.
        lblLat2.Location = loc
        lblLat2.Size = siz
        lblLat2.Font = fontA
        If blnRtl = True Then
            lblLat2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLat2.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude degrees
        setsize(8, 16, 25, 20, dblResize, fraLatitude.Width, loc, siz)
        txtLatDeg.Location = loc
        txtLatDeg.Size = siz
        txtLatDeg.Font = fontA
        If blnRtl = True Then
            txtLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude degree
        setsize(33, 17, 9, 17, dblResize, fraLatitude.Width, loc, siz)
        lblLatDeg.Location = loc
        lblLatDeg.Size = siz
        lblLatDeg.Font = fontA
        If blnRtl = True Then
            lblLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLatDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude minutes
        setsize(42, 16, 25, 20, dblResize, fraLatitude.Width, loc, siz)
        txtLatMin.Location = loc
        txtLatMin.Size = siz
        txtLatMin.Font = fontA
        If blnRtl = True Then
            txtLatMin.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLatMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude minute
        setsize(67, 17, 9, 17, dblResize, fraLatitude.Width, loc, siz)
        lblLatMin.Location = loc
        lblLatMin.Size = siz
        lblLatMin.Font = fontA
        If blnRtl = True Then
            lblLatMin.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLatMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude seconds
        setsize(76, 16, 33, 20, dblResize, fraLatitude.Width, loc, siz)
        txtLatSec.Location = loc
        txtLatSec.Size = siz
        txtLatSec.Font = fontA
        If blnRtl = True Then
            txtLatSec.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLatSec.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude second
        setsize(109, 17, 9, 17, dblResize, fraLatitude.Width, loc, siz)
        lblLatSec.Location = loc
        lblLatSec.Size = siz
        lblLatSec.Font = fontA
        If blnRtl = True Then
            lblLatSec.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLatSec.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude North
        setsize(126, 17, 57, 17, dblResize, fraLatitude.Width, loc, siz)
        ' The hemisphere buttons sit at x 126 and 191 with width 57, so the second ends at 248,
        ' inside the group's design width of 256.
        optNorth.Location = loc
        optNorth.Size = siz
        optNorth.Font = fontA
        If blnRtl = True Then
            optNorth.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optNorth.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Latitude South
        setsize(191, 17, 57, 17, dblResize, fraLatitude.Width, loc, siz)
        optSouth.Location = loc
        optSouth.Size = siz
        optSouth.Font = fontA
        If blnRtl = True Then
            optSouth.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optSouth.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude group
        setsize(8, 177, 256, 46, dblResize, ClientSize.Width, loc, siz)
        ' The longitude group repeats the latitude group's inner offsets exactly, 54 design units
        ' lower (123 to 177). A layout change to one group should normally be copied to the other.
        fraLongitude.Location = loc
        fraLongitude.Size = siz
        fraLongitude.Font = fontA
        If blnRtl = True Then
            fraLongitude.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraLongitude.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude decimal
        setsize(8, 16, 101, 20, dblResize, fraLongitude.Width, loc, siz)
        txtLong.Location = loc
        txtLong.Size = siz
        txtLong.Font = fontA
        If blnRtl = True Then
            txtLong.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLong.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude degree
        setsize(109, 17, 9, 17, dblResize, fraLongitude.Width, loc, siz)
        lblLongDeg2.Location = loc
        lblLongDeg2.Size = siz
        lblLongDeg2.Font = fontA
        If blnRtl = True Then
            lblLongDeg2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLongDeg2.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude degrees
        setsize(8, 16, 25, 20, dblResize, fraLongitude.Width, loc, siz)
        txtLongDeg.Location = loc
        txtLongDeg.Size = siz
        txtLongDeg.Font = fontA
        If blnRtl = True Then
            txtLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude degree
        setsize(33, 17, 9, 17, dblResize, fraLongitude.Width, loc, siz)
        lblLongDeg.Location = loc
        lblLongDeg.Size = siz
        lblLongDeg.Font = fontA
        If blnRtl = True Then
            lblLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLongDeg.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude minutes
        setsize(42, 16, 25, 20, dblResize, fraLongitude.Width, loc, siz)
        txtLongMin.Location = loc
        txtLongMin.Size = siz
        txtLongMin.Font = fontA
        If blnRtl = True Then
            txtLongMin.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLongMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude minute
        setsize(67, 17, 9, 17, dblResize, fraLongitude.Width, loc, siz)
        lblLongMin.Location = loc
        lblLongMin.Size = siz
        lblLongMin.Font = fontA
        If blnRtl = True Then
            lblLongMin.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLongMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude seconds
        setsize(76, 16, 33, 20, dblResize, fraLongitude.Width, loc, siz)
        txtLongSec.Location = loc
        txtLongSec.Size = siz
        txtLongSec.Font = fontA
        If blnRtl = True Then
            txtLongSec.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLongSec.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude second
        setsize(109, 17, 9, 17, dblResize, fraLongitude.Width, loc, siz)
        lblLongSec.Location = loc
        lblLongSec.Size = siz
        lblLongSec.Font = fontA
        If blnRtl = True Then
            lblLongSec.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLongSec.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude East
        setsize(126, 17, 57, 17, dblResize, fraLongitude.Width, loc, siz)
        optEast.Location = loc
        optEast.Size = siz
        optEast.Font = fontA
        If blnRtl = True Then
            optEast.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optEast.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Longitude West
        setsize(191, 17, 57, 17, dblResize, fraLongitude.Width, loc, siz)
        optWest.Location = loc
        optWest.Size = siz
        optWest.Font = fontA
        If blnRtl = True Then
            optWest.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optWest.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Height label
        setsize(8, 232, 121, 17, dblResize, ClientSize.Width, loc, siz)
        ' The height row is laid out against the whole client width, between the longitude group,
        ' which ends at design y 223, and the time zone group at 259.
        lblHeight.Location = loc
        lblHeight.Size = siz
        lblHeight.Font = fontA
        If blnRtl = True Then
            lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Height text
        setsize(137, 231, 33, 20, dblResize, ClientSize.Width, loc, siz)
        txtHeight.Location = loc
        txtHeight.Size = siz
        txtHeight.Font = fontA
        If blnRtl = True Then
            txtHeight.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Height meter
        setsize(178, 232, 121, 17, dblResize, ClientSize.Width, loc, siz)
        lblHeightM.Location = loc
        lblHeightM.Size = siz
        lblHeightM.Font = fontA
        If blnRtl = True Then
            lblHeightM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblHeightM.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone group
        setsize(8, 259, 218, 156, dblResize, ClientSize.Width, loc, siz)
        ' The time zone group is the tallest block (156 high) and holds three nested groups. Its
        ' width must be set before txtTZ and the others, which read fraTZ.Width.
        fraTZ.Location = loc
        fraTZ.Size = siz
        fraTZ.Font = fontA
        If blnRtl = True Then
            fraTZ.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone decimal
        setsize(8, 16, 65, 20, dblResize, fraTZ.Width, loc, siz)
        ' txtTZ and txtTZH share design point (8, 16), and lblTZ2 and lblTZM share x 75, the same
        ' overlay used for latitude and longitude.
        txtTZ.Location = loc
        txtTZ.Size = siz
        txtTZ.Font = fontA
        If blnRtl = True Then
            txtTZ.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone hours
        setsize(75, 17, 9, 17, dblResize, fraTZ.Width, loc, siz)
        lblTZ2.Location = loc
        lblTZ2.Size = siz
        lblTZ2.Font = fontA
        If blnRtl = True Then
            lblTZ2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblTZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone hour
        setsize(8, 16, 33, 20, dblResize, fraTZ.Width, loc, siz)
        txtTZH.Location = loc
        txtTZH.Size = siz
        txtTZH.Font = fontA
        If blnRtl = True Then
            txtTZH.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtTZH.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone hours
        setsize(41, 17, 9, 17, dblResize, fraTZ.Width, loc, siz)
        lblTZH.Location = loc
        lblTZH.Size = siz
        lblTZH.Font = fontA
        If blnRtl = True Then
            lblTZH.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblTZH.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone minutes
        setsize(50, 16, 25, 20, dblResize, fraTZ.Width, loc, siz)
        txtTZM.Location = loc
        txtTZM.Size = siz
        txtTZM.Font = fontA
        If blnRtl = True Then
            txtTZM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtTZM.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone minute
        setsize(75, 17, 9, 17, dblResize, fraTZ.Width, loc, siz)
        lblTZM.Location = loc
        lblTZM.Size = siz
        lblTZM.Font = fontA
        If blnRtl = True Then
            lblTZM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblTZM.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone Ahead of UTC
        setsize(8, 44, 113, 66, dblResize, fraTZ.Width, loc, siz)
        ' fraAhead is a group nested in fraTZ. Its own buttons below are measured against
        ' fraAhead.Width, so a third level of containment follows the same order: the outer group
        ' first, then the inner group, then its buttons.
        fraAhead.Location = loc
        fraAhead.Size = siz
        fraAhead.Font = fontA
        If blnRtl = True Then
            fraAhead.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraAhead.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone ahead
        setsize(8, 16, 97, 17, dblResize, fraAhead.Width, loc, siz)
        optAhead.Location = loc
        optAhead.Size = siz
        optAhead.Font = fontA
        If blnRtl = True Then
            optAhead.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optAhead.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Time zone behind
        setsize(8, 41, 97, 17, dblResize, fraAhead.Width, loc, siz)
        optBehind.Location = loc
        optBehind.Size = siz
        optBehind.Font = fontA
        If blnRtl = True Then
            optBehind.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optBehind.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'DST
        setsize(129, 8, 81, 66, dblResize, fraTZ.Width, loc, siz)
        ' fraDST and fraAutoTZ form a right-hand column at x 129 inside fraTZ, stacked at y 8 and
        ' 82 with height 66 each. Each one's buttons use that group's own width.
        fraDST.Location = loc
        fraDST.Size = siz
        fraDST.Font = fontA
        If blnRtl = True Then
            fraDST.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraDST.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'ST
        setsize(8, 16, 65, 17, dblResize, fraDST.Width, loc, siz)
        optST.Location = loc
        optST.Size = siz
        optST.Font = fontA
        If blnRtl = True Then
            optST.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optST.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'DST
        setsize(8, 41, 65, 17, dblResize, fraDST.Width, loc, siz)
        optDST.Location = loc
        optDST.Size = siz
        optDST.Font = fontA
        If blnRtl = True Then
            optDST.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optDST.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Automatic time zone
        setsize(129, 82, 81, 66, dblResize, fraTZ.Width, loc, siz)
        fraAutoTZ.Location = loc
        fraAutoTZ.Size = siz
        fraAutoTZ.Font = fontA
        If blnRtl = True Then
            fraAutoTZ.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraAutoTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Auto
        setsize(8, 16, 65, 17, dblResize, fraAutoTZ.Width, loc, siz)
        optAuto.Location = loc
        optAuto.Size = siz
        optAuto.Font = fontA
        If blnRtl = True Then
            optAuto.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optAuto.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Manual
        setsize(8, 41, 65, 17, dblResize, fraAutoTZ.Width, loc, siz)
        optManual.Location = loc
        optManual.Size = siz
        optManual.Font = fontA
        If blnRtl = True Then
            optManual.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optManual.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Default
        setsize(77, 423, 57, 20, dblResize, ClientSize.Width, loc, siz)
        ' The three buttons share one row at design y 423 with a 65-unit step (77, 142, 207). OK
        ' ends at 264, leaving an 8-unit margin on each side of the 272 design width.
        cmdDefault.Location = loc
        cmdDefault.Size = siz
        cmdDefault.Font = fontA
        If blnRtl = True Then
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'Cancel
        setsize(142, 423, 57, 20, dblResize, ClientSize.Width, loc, siz)
        cmdCancel.Location = loc
        cmdCancel.Size = siz
        cmdCancel.Font = fontA
        If blnRtl = True Then
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        'OK
        setsize(207, 423, 57, 20, dblResize, ClientSize.Width, loc, siz)
        cmdOK.Location = loc
        cmdOK.Size = siz
        cmdOK.Font = fontA
        If blnRtl = True Then
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

    End Sub

    ''' <summary>
    ''' Any size change re-runs the full layout, so the scale factor always matches the current
    ''' client area.
    ''' </summary>
    Private Sub frmLocation_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        MyRedraw()
    End Sub

    ''' <summary>
    ''' VisibleChanged fires both when the form is shown and when it is hidden. MyRedraw exits on
    ''' the hidden case, so only the showing case lays out controls that may have missed resizes
    ''' while hidden.
    ''' </summary>
    Private Sub frmLocation_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        MyRedraw()
    End Sub

    ''' <summary>
    ''' Restores the built-in default location, but only after the user confirms, and skips the
    ''' prompt when nothing differs from the default.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click

        Try
        ' The operands are joined with And, not AndAlso, so every conversion runs even after one
        ' comparison fails. Any box holding non-numeric text therefore throws
        ' InvalidCastException. The text-to-number comparisons such as txtLat.Text = 31.776
        ' convert the text in the same way. The names are checked against entry 0 of each name
        ' array, which is the form passed in the intLanguage 0 branch below.
        If CShort(txtLatDeg.Text) = 31 And CShort(txtLatMin.Text) = 46 And CDbl(txtLatSec.Text) = 33.6 And optNorth.Checked = True And CShort(txtLongDeg.Text) = 35 And CShort(txtLongMin.Text) = 14 And CDbl(txtLongSec.Text) = 2.4 And optEast.Checked = True And CShort(txtTZH.Text) = 2 And CShort(txtTZM.Text) = 0 And optAhead.Checked = True And txtLat.Text = 31.776 And txtLong.Text = 35.234 And txtTZ.Text = 2 And txtHeight.Text = 728 And optAuto.Checked = True And optDST.Checked = True _
            And blnNameValid = True And udtLocationData.udtCountryState(cboCountry.SelectedIndex).strCountryState(0) = "Israel" And udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).strCity(0) = "Jerusalem" And udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).udtNeighborhood(cboNeighborhood.SelectedIndex).strNeighborhood(0) = "Temple Mount" Then
            'Nothing has changed from Israel default, exit
            Exit Sub
        End If
        Catch ex As InvalidCastException
            ' A box that does not hold a number differs from the default, so the user is asked.
        End Try

        'Check with user
        strMsgBox = strTexts(20 + intLanguage)
        ' The message text comes from strTexts at 20 + intLanguage, so each language reads its own
        ' consecutive entry. Only an OK result goes on to overwrite the fields.
        MyMsgBox.ShowDialog()
        If MyMsgBox.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub

        'reset all values
        Dim intCountry As Short
        ' These indexes start at 0 and are handed in turn to ChangeCountry, ChangeCity and
        ' ChangeNeighborhood below, so all three calls share one set of variables.
        Dim intCity As Short
        Dim intNeighborhood As Short
        blnAllowChange = False 'this procedure will handle adjustments

        ' The degree, minute and second values agree with the decimal ones set below: 31 + 46/60 +
        ' 33.6/3600 = 31.776, and 35 + 14/60 + 2.4/3600 = 35.234.
        txtLatDeg.Text = "31"
        txtLatMin.Text = "46"
        txtLatSec.Text = "33.6"
        optNorth.Checked = True
        optSouth.Checked = False
        txtLongDeg.Text = "35"
        txtLongMin.Text = "14"
        txtLongSec.Text = "2.4"
        optEast.Checked = True
        optWest.Checked = False
        ' Two hours and zero minutes ahead matches the decimal time zone value of 2 set with txtTZ
        ' below.
        txtTZH.Text = "2"
        txtTZM.Text = "0"
        optAhead.Checked = True
        optBehind.Checked = False
        txtLat.Text = "31.776"
        txtLong.Text = "35.234"
        txtTZ.Text = "2"
        txtHeight.Text = "728"
        ' Both buttons of each pair are set explicitly rather than relying on radio-button
        ' grouping to clear the partner, so each pair ends in a known state.
        optAuto.Checked = True
        optManual.Checked = False
        optDST.Checked = True
        optST.Checked = False
        ' The check at the top of this method requires this flag to be True, so a location that
        ' was just reset counts as unchanged on the next click.
        blnNameValid = True
        ' The same place is selected by the name stored for the current language. For an
        ' intLanguage other than 0 or 1, no Change call runs and the country, city and
        ' neighborhood selections stay as they were, while the coordinate fields are still reset.
        Select Case intLanguage
            Case 0
                ChangeCountry("Israel", intCountry, intCity, intNeighborhood)
                ChangeCity("Jerusalem", intCountry, intCity, intNeighborhood)
                ChangeNeighborhood("Temple Mount", intCountry, intCity, intNeighborhood)
            Case 1
                ChangeCountry("ישראל", intCountry, intCity, intNeighborhood)
                ChangeCity("ירושלים", intCountry, intCity, intNeighborhood)
                ChangeNeighborhood("הר הבית", intCountry, intCity, intNeighborhood)
        End Select

        ' Set back only after every field and selection has been rewritten, so change handling
        ' resumes on the final default values.
        blnAllowChange = True

    End Sub

End Class
