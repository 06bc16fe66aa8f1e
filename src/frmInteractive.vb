' Draws an interactive world map on the MDraw vector canvas. It draws a graticule for the selected
' net (cnet), then each visible plate outline rotated for PlateTime, then labelled point markers.
' Every point is projected into twip coordinates about a centre (cr, ct) shifted by the pan terms
' zx and zy. Load sizes the canvas to the screen, sets scale and centre and draws once; the option
' buttons set cnet and call redraw. Polyline points are gathered in the shared pts array with a
' slot count and flushed into one canvas object when a line ends or jumps.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class frmInteractive
	Inherits System.Windows.Forms.Form
    Dim fac As Object
    ''' <summary>
    ''' Vertical pan term: placements add 2*zx (times fc in most routines) to the screen y.
    ''' </summary>
    Dim zx As Object
    ''' <summary>
    ''' Horizontal centre in twips, half of OrigWidth, set in Load; projected x is measured from it.
    ''' </summary>
    Dim cr As Object
    ''' <summary>
    ''' Projection scale in twips; Load sets it to a third of ct.
    ''' </summary>
    Dim circ As Object
    Dim ct As Object
    ''' <summary>
    ''' Multiplier on projected offsets and pan terms; Load sets it to 1 and nothing shown changes
    ''' it.
    ''' </summary>
    Dim fc As Object
    ''' <summary>
    ''' Horizontal pan term: placements subtract 2*zy (times fc in most routines) from the screen x.
    ''' </summary>
    Dim zy As Object
    ''' <summary>
    ''' Zoom multiplier applied by md_zoomer; Load starts it at 1.
    ''' </summary>
    Dim md_zoom As Object
    ''' <summary>
    ''' Mouse mode; 4 means the next canvas click recentres and zooms.
    ''' </summary>
    Dim DrawMd As Object
    Dim CCRot As Single
    ''' <summary>
    ''' Clears and redraws net, plates and markers in that order, so markers are added after the
    ''' outlines; md_zoomer(0) then reapplies picture size and offsets without changing the zoom.
    ''' </summary>
    Private Sub redraw()

        '**** This redraws the newly rotated map

        MDraw.Clear()
        MDraw.MousePointer = MetaDrawLib.C_MousePointer.mdHand
        Call draw_net()
        Call galls()
        Call draw_bugs()
        Call md_zoomer(0)
        MDraw.MousePointer = MetaDrawLib.C_MousePointer.mdNorth

    End Sub
    ''' <summary>
    ''' Draws the graticule for cnet. For "moll" and "mSanson" each line is sampled, projected by
    ''' line5000, placed by convert2, buffered in pts and flushed by add_object_net; for "galls"
    ''' every line is straight, so each is added from its two end points. Any other cnet draws no
    ''' net.
    ''' </summary>
    Sub draw_net()

        Dim Y As Object
        Dim X As Object
        Dim Longsav As Object
        Dim latsav As Object
        Dim px As Object
        Dim py As Object
        Dim lineofit As Object
        Dim incr As Object
        Dim OMEG As Object
        Dim HSPACE As Object
        Dim VSPACE As Object
        Dim BB As Object
        Dim x2 As Object
        Dim y22 As Object
        Dim X9 As Object
        Dim Y9 As Object
        Dim a9 As Object
        Dim o9 As Object
        Dim x1 As Object
        Dim y1 As Object
        Dim topY As Object
        Dim botY As Object
        Dim longdraw As Object
        Dim latdraw As Object
        Dim latline As Integer
        Dim longline As Integer
        Dim first As Object
        Dim bb4 As Object
        Dim linestep As Object
        Dim bb5 As Object

        Select Case cnet


            Case "moll", "mSanson"

                HSPACE = 5
                incr = -OMEG
                bb4 = cr
                bb5 = ct


                ' Parallels every 30 degrees from -90 to 90, each traced west to east in 5-degree
                ' steps, 73 points per line.
                For latline = -90 To 90 Step 30

                    first = 1

                    For longline = -180 To 180 Step HSPACE

                        ' Wraps longitude into -180..180, e.g. 200 becomes -160 and -190 becomes
                        ' 170, then negates it, the same steps galls and project_point take.
                        longdraw = longline - OMEG
                        If longdraw > 180 Then longdraw = -(360 - longdraw)
                        If longdraw < -180 Then longdraw = 360 + longdraw
                        latdraw = latline
                        longdraw = -longdraw
                        Y = 90 - latdraw
                        X = 90 - longdraw
                        py = Y
                        px = X

                        ' line5000 writes the vertical offset into X9 and the horizontal one into
                        ' Y9; convert2 takes them in that order and returns screen x in a9 and y
                        ' in o9.
                        Call line5000(py, px, X9, Y9, x2, y22, latdraw, longdraw)

                        Call convert2(X9, Y9, a9, o9)


                        ' On the first point of a line, points left from the previous line are
                        ' flushed, so each parallel is its own polyline. The equator gets width 1
                        ' and other parallels 0; the lineW in force when add_object_net runs is
                        ' the one applied.
                        If first = 1 Then
                            If mdcount <> 0 Then Call add_object_net()
                            first = 0
                        Else
                            If Math.Abs(latline) < 0.1 Then
                                lineW = 1
                            Else
                                lineW = 0
                            End If
                        End If
                        ' Each point takes two slots, x then y, truncated by Int; mdcount counts
                        ' slots, so 73 points leave it at 146.
                        pts(mdcount) = Int(CDbl(a9))
                        pts(mdcount + 1) = Int(CDbl(o9))
                        mdcount = mdcount + 2


                    Next

                    Call add_object_net()

                Next

                ' Meridians every 30 degrees, each traced south to north in 5-degree steps, 37
                ' points per line.
                For longline = -180 To 180 Step 30
                    first = 1

                    For latline = -90 To 90 Step HSPACE

                        longdraw = longline - OMEG

                        If longdraw > 180 Then longdraw = -(360 - longdraw)
                        If longdraw < -180 Then longdraw = 360 + longdraw
                        latdraw = latline
                        ' Latitude 0 is replaced by 0.001, as in galls and project_point.
                        If latdraw = 0 Then latdraw = 0.001
                        longdraw = -longdraw
                        Y = 90 - latdraw
                        X = 90 - longdraw
                        py = Y
                        px = X

                        Call line5000(py, px, X9, Y9, x2, y22, latdraw, longdraw)

                        Call convert2(X9, Y9, a9, o9)

                        If first = 1 Then
                            If mdcount <> 0 Then Call add_object_net()
                            first = 0

                            pts(mdcount) = Int(CDbl(a9))
                            pts(mdcount + 1) = Int(CDbl(o9))
                            mdcount = mdcount + 2
                        Else
                            ' The meridian at longline 0 gets width 1, the others 0.
                            If Math.Abs(longline) <= 0.1 Then
                                lineW = 1
                            Else
                                lineW = 0
                            End If
                            pts(mdcount) = Int(CDbl(a9))
                            pts(mdcount + 1) = Int(CDbl(o9))
                            mdcount = mdcount + 2
                        End If

                    Next

                    Call add_object_net()

                Next


            Case "galls"

                VSPACE = 5

                linestep = 30
                For lineofit = -180 To 180 Step linestep
                    ' BB is the screen x spacing per degree of longitude with fc included, so
                    ' meridian x is cr + BB*lon less the pan; project_point gives the same x for
                    ' "galls", since there Y2 is BB*lon/2 before it is doubled and scaled by fc.
                    BB = ((6.28318530717958 * circ * fc * Math.Cos(0.7853981633974475)) / 360)
                    x1 = (cr + (BB * lineofit)) - ((zy * fc) * 2)
                    a9 = x1
                    ' topY and botY are the projected offsets of latitudes +90 and -90, so each
                    ' meridian is a vertical segment between them at one x (a9 = x1).
                    topY = (circ * fc * Math.Sin(1.570796326794895)) * (1 + Math.Cos(0.7853981633974475)) / (1 + Math.Cos(1.570796326794895))
                    botY = (circ * fc * Math.Sin(-1.570796326794895)) * (1 + Math.Cos(0.7853981633974475)) / (1 + Math.Cos(-1.570796326794895))
                    y1 = ct + topY
                    y1 = y1 + ((zx * fc) * 2)
                    o9 = ct + botY
                    o9 = o9 + ((zx * fc) * 2)
                    Longsav = lineofit + OMEG
                    If Longsav > 360 Then Longsav = Longsav - 360
                    ' Each segment goes straight to the canvas, not through pts.
                    MDraw.AddObject(1, Int(CDbl(x1)), Int(CDbl(y1)), Int(CDbl(a9)), Int(CDbl(o9)))
                    MDraw.LineColor = Color.Black
                Next lineofit

                For lineofit = -90 To 90 Step linestep

                    ' Each parallel is a horizontal segment (o9 = y1) spanning equal distances
                    ' either side of cr, at the y its latitude gives under the same formula used
                    ' for plate outlines.
                    x1 = (cr - (pi * circ * fc * Math.Cos(0.7853981633974475))) - ((zy * fc) * 2)
                    a9 = (cr + (pi * circ * fc * Math.Cos(0.7853981633974475))) - ((zy * fc) * 2)
                    latsav = (circ * fc * Math.Sin(lineofit * RADPERDEG)) * (1 + Math.Cos(0.7853981633974475)) / (1 + Math.Cos(lineofit * RADPERDEG))
                    y1 = ct + latsav
                    y1 = y1 + ((zx * fc) * 2)
                    o9 = y1

                    MDraw.AddObject(1, Int(CDbl(x1)), Int(CDbl(y1)), Int(CDbl(a9)), Int(CDbl(o9)))
                    MDraw.LineColor = Color.Black
                Next lineofit

        End Select


    End Sub
    Private Sub ObjectParameters()
        '/*------------------*/
        '/* event called to change object parameters when an object is selected*/
        '/*------------------*/
        Static a9 As Object
        Static o9 As Object
        Dim c As Integer
        Dim w As Object
        Dim h As Object
        Dim ri As Object
        Dim Le As Object
        Dim x1 As Integer
        Dim x2 As Integer
        Dim draw9 As Object
        Dim X9 As Object
        Dim Y9 As Object
        Dim y1 As Integer
        Dim LL As String

        MDraw.Current = 2
        MDraw.ObjMove = MetaDrawLib.C_ObjMove.mdObjCenter
        If MDraw.Current < 10 Then
        Else
            MDraw.GetBounds(x1, y1, x2, c, 0)
            If o9 <> ri And a9 <> Le Then

                LL = VB6.Format(ri, "000.0") & "  " & VB6.Format(Le, "0000.0")

                Call draw9.AddItem(LL)
                FirstLat = Val(Trim(Mid(draw9.List(0), 1, 7)))
                FirstLong = Val(Trim(Mid(draw9.List(0), 7, 10)))
            End If
            a9 = Le
            o9 = ri

            X9.Text = VB6.Format(w, "0.00")
            Y9.Text = VB6.Format(h, "0.00")
        End If

    End Sub
    ''' <summary>
    ''' Steps the zoom by 0.5 per unit of aaa, floored at 1 on a step, and sizes the picture to 1.2
    ''' times the original size times the zoom. The offsets centre the enlarged picture: at zoom 1
    ''' with OrigWidth W twips, PicXSize is 1.2W and PicXOfs is 0.6W - (W - one pixel in twips)/2,
    ''' about 0.1W.
    ''' </summary>
    Private Sub md_zoomer(ByRef aaa As Object)

        If aaa <> 0 Then
            md_zoom = md_zoom + 0.5 * aaa
            If md_zoom < 1 Then md_zoom = 1
        End If
        ' Redraw is off while the four settings change and switched on once at the end.
        MDraw.Redraw = False
        MDraw.PicXSize = 1.2 * md_zoom * MDraw.OrigWidth
        MDraw.PicYSize = 1.2 * md_zoom * MDraw.OrigHeight
        MDraw.PicXOfs = (MDraw.PicXSize / 2) - ((VB6.PixelsToTwipsX(MDraw.Width) - VB6.TwipsPerPixelX()) / 2)
        MDraw.PicYOfs = (MDraw.PicYSize / 2) - ((VB6.PixelsToTwipsY(MDraw.Height) - VB6.TwipsPerPixelY()) / 2)
        MDraw.Redraw = True
    End Sub

    ''' <summary>
    ''' Arms centre-zoom mode; the bold caption stays until MDraw_MouseClick handles the click and
    ''' clears it.
    ''' </summary>
    Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command3.Click
        DrawMd = 4

        MDraw.MousePointer = MetaDrawLib.C_MousePointer.mdZoom
        MDraw.CtlEditMode = MetaDrawLib.C_EditMode.mdSelect
        Command3.Font = VB6.FontChangeBold(Command3.Font, True)

    End Sub

    ''' <summary>
    ''' While DrawMd is 4 (after Zoom_Center), a click makes the clicked picture point the centre
    ''' (cr, ct) and steps the zoom in once, then ends the mode.
    ''' </summary>
    Private Sub MDraw_MouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MDraw.MouseClick
        Dim x As Object
        Dim y As Object
        If DrawMd <> 4 Then Exit Sub
        ' Converts control pixels to picture coordinates: twips plus the scroll offset, scaled by
        ' PicWidth/PicXSize to undo the zoom enlargement.
        x = (VB6.PixelsToTwipsX(eventArgs.X) + MDraw.PicXOfs) * MDraw.PicWidth / MDraw.PicXSize
        y = (VB6.PixelsToTwipsY(eventArgs.Y) + MDraw.PicYOfs) * MDraw.PicHeight / MDraw.PicYSize
        ' Placements subtract 2*zy*fc from x, so adding (x - cr)/(2*fc) moves the clicked point by
        ' cr - x. E.g. cr 6000, click at 7000, fc 1: zy grows by 500 and the point moves to 6000.
        ' The zx line does the same for y.
        zy = zy + (x - cr) / (2 * fc)
        zx = zx + (ct - y) / (2 * fc)
        ' Zooms in one step (md_zoom + 0.5) before redrawing with the new pans.
        Call md_zoomer(1)
        Call redraw()
        DrawMd = 0
        Command3.Font = VB6.FontChangeBold(Command3.Font, False)
    End Sub
	
    Private Sub frmInteractive_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim x9 As Object
        Dim y9 As Object

        ' The canvas takes 92% of the screen height, converted through twips, and the full screen
        ' width.
        MDraw.Height() = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) * 0.92)
        MDraw.Width() = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        ' OrigWidth and OrigHeight hold the control size in twips, and PicWidth and PicHeight
        ' equal them, so the picture coordinate space matches the control's twip size.
        MDraw.OrigWidth() = VB6.PixelsToTwipsX(MDraw.Width)
        MDraw.OrigHeight() = VB6.PixelsToTwipsY(MDraw.Height)
        MDraw.PicHeight = MDraw.OrigHeight
        MDraw.PicWidth = MDraw.OrigWidth
        Frame2.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        If cnet = "moll" Then
            Option1.Checked = True
        ElseIf cnet = "galls" Then
            Option2.Checked = True
        Else
            Option3.Checked = True
        End If
        fc = 1
        circ = 100


        zx = 0
        zy = 0
        x9 = 0
        y9 = 0
        fac = 30 * fc
        md_zoom = 1
        ' Centre is the middle of the canvas: OrigHeight 12000 twips gives ct 6000 and then circ
        ' 2000.
        cr = MDraw.OrigWidth / 2
        ct = MDraw.OrigHeight / 2
        circ = ct / 3
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' RecFromTable 1 makes galls skip rotfnd on this draw; galls also sets it back to 1 on
        ' return, so rotfnd runs only after other code changes it.
        RecFromTable = 1
        ' Applies the zoom-1 size and offsets before drawing.
        Call md_zoomer(0)

        ' Checking the option above already drew once, before the scale and centre were set.
        MDraw.Clear()
        Call draw_net()
        Call galls()
        Call draw_bugs()
        System.Windows.Forms.Cursor.Current = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Draws each visible plate outline. Per plate it copies the stored outline into
    ''' latitude/longitude, applies the pole rotation through Rotate, projects each point for cnet
    ''' with the formulas project_point uses, and buffers screen points in pts, flushing a polyline
    ''' through add_object_int at each plate start, each jump and each plate end.
    ''' </summary>
    Private Sub galls()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Error handling is off here, so an error goes back to the caller.
        On Error GoTo 0
        Dim RPITCH As Single
        Dim RDIP As Single
        Dim LastPlateId As Short
        Dim farge As String
        Dim futureMult As Object
        Dim LongOffset As Object
        Dim cd As Integer
        Dim lines As Integer
        Dim loop3 As Integer
        Dim X As Object
        Dim Y As Object
        Dim px As Object
        Dim py As Object
        Dim BB As Object
        Dim AA As Object
        Dim X2 As Object
        Dim Y2 As Object
        Dim OOx2(5000) As Object
        Dim LX(5000) As Object
        Dim LY(5000) As Object
        Dim OOy2(5000) As Object
        Dim x1 As Object
        Dim x3 As Object
        Dim Y4 As Object
        Dim yy1 As Object
        Dim ridx As Object
        Dim ridy As Object

        futureMult = 1
        ' A negative PlateTime is treated as a future time. The 5 rotations are used, scaled by
        ' -|Future|/5, so -10 gives futureMult -2. PlateTime is 5 while the plates are drawn and
        ' gets the negative value back from Future at the end, for the next redraw.
        If PlateTime < 0 Then
            Future = PlateTime
            PlateTime = 5
            futureMult = -1 * (Math.Abs(Future) / 5)
        End If


        ' With RecFromTable 1 the rot table already held is reused; otherwise rotfnd runs with the
        ' time and inc before any plate is drawn.
        If RecFromTable <> 1 Then Call rotfnd(PlateTime, inc)


        For cd = 1 To plates
            filename = PlateName(cd)

            ' A plate is drawn only when on and PlateTo <= PlateTime <= PlateFrom, with PlateTo 0
            ' meaning no lower bound. E.g. PlateFrom 100, PlateTo 50: drawn for times 50 to 100,
            ' skipped at 40 or 120.
            If PlateON(cd) = 0 Then GoTo dontdraw2
            If PlateTime > PlateFrom(cd) Then GoTo dontdraw2
            If PlateTo(cd) <> 0 And PlateTime < PlateTo(cd) Then GoTo dontdraw2

            ' lencon is an inclusive last index, so lencon + 1 points are copied.
            lencon = StoreLencon(cd)

            For lines = 0 To lencon
                latitude(lines) = StoreLat(cd, lines)
                longitude(lines) = StoreLong(cd, lines)
            Next lines


            'Check pole position was entered
            If PlateId(cd) <> LastPlateId Then
                ' LastPlateId holds the plate id whose pole was looked up last, and a plate with
                ' the same id reuses PLat, PLon and Omeg. Every matching row calls Rotate in turn.
                ' If no row matches, the values from the previous plate stay in force.
                For loop3 = 1 To inc

                    ' Column 5 of rot holds the plate id and columns 1 to 3 the pole latitude,
                    ' longitude and angle; only the angle is scaled by futureMult.
                    If rot(loop3, 5) = PlateId(cd) Then

                        PLat = rot(loop3, 1)
                        PLon = rot(loop3, 2)
                        Omeg = rot(loop3, 3) * futureMult

                        Call Rotate(PLat, PLon, Omeg)

                        LastPlateId = PlateId(cd)

                    End If

                Next loop3
            Else

                ' Same id as the last looked-up plate, so the pole values still held are applied
                ' to this outline.
                Call Rotate(PLat, PLon, Omeg)

            End If

            ' farge holds the OLE value of black as text and is passed to add_object_int for every
            ' polyline of the plate.
            farge = System.Drawing.ColorTranslator.ToOle(Color.Black) 'this statement now changes the color
            PlateObject = PlateId(cd)

            FeaturePos = cd


            ' locatefound records the pole as "lat/lon/angle", each rounded to two decimals; Str
            ' puts a leading space before non-negative values.
            locatefound = Str(CDbl(VB6.Format(PLat, "0.00"))) & "/" & Str(CDbl(VB6.Format(PLon, "0.00"))) & "/" & Str(CDbl(VB6.Format(Omeg, "0.00")))


            For lines = 0 To lencon

                RPITCH = longitude(lines)

                RDIP = latitude(lines)


                ' Wraps longitude into -180..180, avoids an exact zero latitude and negates
                ' longitude, the same steps as project_point.
                RPITCH = RPITCH - LongOffset

                If RPITCH > 180 Then RPITCH = -(360 - RPITCH)

                If RPITCH < -180 Then RPITCH = 360 + RPITCH

                If RDIP = 0 Then RDIP = 0.001

                RPITCH = -RPITCH

                Y = 90 - RDIP

                X = 90 - RPITCH

                py = Y

                px = X

                ' Y2 becomes the horizontal offset and X2 the vertical one. Any cnet other than
                ' "moll" and "galls" takes the last branch, the formula line5000 uses for
                ' "mSanson".
                If cnet = "moll" Then

                    Y2 = (0.4 * circ * 2 * Math.Sqrt(2) * (Math.Cos(((RDIP * RADPERDEG)))) * (((RPITCH * RADPERDEG) / pi)) * -1)
                    X2 = (0.4 * circ * Math.Sqrt(2)) * (Math.Sin((RDIP * RADPERDEG)))

                ElseIf cnet = "galls" Then

                    'longitude
                    BB = (6.28318530717958 * circ * (Math.Cos(0.7853981633974475))) / 360
                    'latitude
                    AA = (circ * (Math.Sin(RDIP * RADPERDEG)) * (1 + Math.Cos(0.7853981633974475))) / (1 + Math.Cos(RDIP * RADPERDEG))

                    Y2 = (((-1 * BB) * RPITCH) / 2)
                    X2 = AA / 2

                Else

                    Y2 = (0.4 * circ * RPITCH * RADPERDEG * Math.Cos(RDIP * RADPERDEG) * -1)
                    X2 = (0.4 * circ * RDIP * RADPERDEG)


                End If

                ' Screen x is cr + 2*Y2*fc - 2*zy*fc and y is ct - 2*X2*fc + 2*zx*fc; with no pan
                ' and fc 1, Y2 = 100 and X2 = 50 land at (cr + 200, ct - 100).
                x3 = X2 * fc
                x1 = Y2 * fc

                Y4 = cr + (x1 * 2)
                yy1 = ct - (x3 * 2)
                Y4 = Y4 - (zy * 2) * fc
                yy1 = yy1 + (zx * 2) * fc
                ''remark this block if you dont want lines strung together

                If lines <> 0 Then


                    ' A gap of 500 twips or more from the previous point ends the current polyline
                    ' first, so an outline is not joined across a jump such as the wrap at 180.
                    ' E.g. (1000, 2000) to (1300, 2400) is exactly 500 apart and splits.
                    If Math.Sqrt(Math.Abs(yy1 - ridy) ^ 2 + Math.Abs(Y4 - ridx) ^ 2) < 500 Then

                    Else
                        If md_count <> 0 Then

                            Call add_object_int(farge)

                        End If

                    End If

                Else

                    ' The first point of a plate flushes anything still buffered.
                    If md_count <> 0 Then

                        Call add_object_int(farge)

                    End If

                End If


                pts(md_count) = Int(CDbl(Y4))
                pts(md_count + 1) = Int(CDbl(yy1))
                md_count = md_count + 2
                ridx = Y4
                ridy = yy1

            Next lines

            ' Flushes the plate's last polyline.
            Call add_object_int(farge)


            'can ditch the lines joining plots, by putting this code here

dontdraw2:

        Next cd
        RecFromTable = 1
        If futureMult <> 1 Then PlateTime = Future
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
    End Sub
	
    ''' <summary>
    ''' Projects longitude O and latitude A to screen twips x1, y1 using cnet, centre, circ, fc and
    ''' pans. O and A are ByRef and come back wrapped, negated and nudged off zero.
    ''' </summary>
    Public Sub project_point(ByRef O As Object, ByRef A As Object, ByRef x1 As Object, ByRef y1 As Object)

        Dim LongOffset As Object
        Dim X As Object
        Dim y As Object
        Dim px As Object
        Dim py As Object
        Dim X2 As Object
        Dim Y2 As Object
        Dim BB As Object
        Dim AA As Object
        Dim x3 As Object
        Dim x4 As Object
        O = O - LongOffset
        If O > 180 Then O = -(360 - O)
        If O < -180 Then O = 360 + O
        If A = 0 Then A = 0.001
        O = O * -1

        y = 90 - A

        X = 90 - O

        py = y
        px = X

        If cnet = "moll" Then
            Y2 = (0.4 * circ * 2 * Math.Sqrt(2) * (Math.Cos((A * RADPERDEG))) * ((O * RADPERDEG) / pi)) * -1
            X2 = (0.4 * circ * Math.Sqrt(2)) * (Math.Sin((A * RADPERDEG)))
        ElseIf cnet = "galls" Then
            'longitude
            BB = (6.28318530717958 * circ * (Math.Cos(0.7853981633974475))) / 360
            'latitude
            AA = (circ * (Math.Sin(A * RADPERDEG)) * (1 + Math.Cos(0.7853981633974475))) / (1 + Math.Cos(A * RADPERDEG))

            ' For "galls" this gives x1 = cr + BB*lon*fc - 2*zy*fc, since O is the negated
            ' longitude and Y2 is halved here and doubled below.
            Y2 = (((-1 * BB) * O) / 2)
            X2 = AA / 2
        Else
            ' With no pan, O = 0 and A = 0 (nudged to 0.001), this branch gives Y2 = 0 and a tiny
            ' X2, so the point lands at about (cr, ct).
            Y2 = (0.4 * circ * O * RADPERDEG * Math.Cos(A * RADPERDEG)) * -1
            X2 = (0.4 * circ * A * RADPERDEG)
        End If

        x3 = X2 * fc
        x4 = Y2 * fc
        x1 = (cr + (x4 * 2))
        y1 = (ct - (x3 * 2))
        x1 = x1 - (zy * 2) * fc
        y1 = y1 + (zx * 2) * fc

    End Sub

    ''' <summary>
    ''' Sets the zoom straight from the scroll value, 250 giving 2.5; md_zoomer(0) skips its floor
    ''' of 1, so values below 100 give a zoom below 1.
    ''' </summary>
    Private Sub HScroll1_Change(ByVal newScrollValue As Integer)

        md_zoom = (newScrollValue / 100)
        Call md_zoomer(0)

    End Sub

    ''' <summary>
    ''' Projects (o9, a9) without fc or the factor 2 and stores the offsets as zy and zx. Placements
    ''' subtract 2*zy*fc from x and add 2*zx*fc to y, so at fc 1 the point then projects to (cr,
    ''' ct). o9 comes back wrapped with its original sign, a9 with 0 replaced by 0.001.
    ''' </summary>
    Private Sub zoom(ByRef o9 As Object, ByRef a9 As Object)

        Dim O As Object
        Dim A As Object
        Dim LongOffset As Object
        Dim x9 As Object
        Dim y9 As Object
        Dim OOx2 As Object
        Dim OOy2 As Object
        Dim X2 As Object
        Dim Y2 As Object
        Dim BB As Object
        Dim AA As Object
        O = o9
        A = a9
        O = O - LongOffset
        If O > 180 Then O = -(360 - O)
        If O < -180 Then O = 360 + O
        If A = 0 Then A = 0.001
        O = O * -1
        o9 = O
        a9 = A

        y9 = 90 - a9

        x9 = 90 - o9

        OOx2 = o9
        OOy2 = a9

        If cnet = "moll" Then
            Y2 = (0.4 * circ * 2 * Math.Sqrt(2) * (Math.Cos((OOy2 * RADPERDEG))) * ((OOx2 * RADPERDEG) / pi)) * -1
            X2 = (0.4 * circ * Math.Sqrt(2)) * (Math.Sin((OOy2 * RADPERDEG)))
        ElseIf cnet = "galls" Then
            'longitude
            BB = (6.28318530717958 * circ * (Math.Cos(0.7853981633974475))) / 360
            'latitude
            AA = (circ * (Math.Sin(OOy2 * RADPERDEG)) * (1 + Math.Cos(0.7853981633974475))) / (1 + Math.Cos(OOy2 * RADPERDEG))

            Y2 = (((-1 * BB) * OOx2) / 2)
            X2 = AA / 2
        Else
            Y2 = (0.4 * circ * OOx2 * RADPERDEG * Math.Cos(OOy2 * RADPERDEG)) * -1
            X2 = (0.4 * circ * OOy2 * RADPERDEG)
        End If


        zx = X2

        zy = Y2
        o9 = o9 * (-1)

    End Sub

	''' <summary>
	''' Copies the drawing to the clipboard with option value 16 and beeps when the return is above
	''' 0.
	''' </summary>
	Sub mnuClip_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuClip.Click
		
		Dim ob As Integer
        ob = 16

        Dim clipData As Object
        Dim ret As Short
        ret = MDraw.CopyToClipboard(ob, clipData)
        If ret > 0 Then
            Beep()
        End If
		
	End Sub

	Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
	
	Sub mnuPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

	End Sub
    ''' <summary>
    ''' Marks each of the bugsw points with a filled box and a label object holding bugstext;
    ''' nothing is drawn while frmOrtho's BugsOn box is unchecked.
    ''' </summary>
    Sub draw_bugs()
        Dim ww As Integer
        Dim bugslongd As Object
        Dim bugslatd As Object
        Dim bb3 As Object
        Dim x9 As Object
        Dim y9 As Object
        If frmOrtho.BugsOn.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            Exit Sub
        End If
        For ww = 1 To bugsw
            ' Copied out first because project_point rewrites its longitude and latitude
            ' arguments.
            bugslatd = bugslat(ww)
            bugslongd = bugslong(ww)

            Call project_point(bugslongd, bugslatd, x9, y9)
            bb3 = 40
            MDraw.TextColor = Color.Red
            MDraw.LineColor = Color.Black
            MDraw.FillColor = Color.Black
            ' The box spans 40 twips each side of the point; the label object starts at the point
            ' and runs 400 twips to the right.
            MDraw.AddObject(4, (x9 - bb3), (y9 - bb3), (x9 + bb3), (y9 + bb3))
            MDraw.AddObject(10, x9, y9, x9 + 400, y9)
            MDraw.CtlText = bugstext(ww)

        Next ww


    End Sub
	
	''' <summary>
	''' Names starting with "m" ("moll", "mSanson") pass through unrotated. project_point() also
	''' scales the pan offsets by fc, and the two agree while fc is 1, as Load sets it.
	''' </summary>
	Public Sub convert2(ByRef X As Object, ByRef Y As Object, ByRef x1 As Object, ByRef y1 As Object)
		
		Dim ci As Object
        Dim OOY2 As Object = X
        Dim OOx2 As Object = Y
        Dim x3 As Object
        Dim y2 As Object
        If Strings.Left(cnet, 1) = "m" Then
            y2 = OOY2
            x3 = OOx2
        Else


            ' Turns the pair through ci degrees with the usual 2-D rotation before placement.
            y2 = (OOY2 * Math.Cos(ci * RADPERDEG)) + (OOx2 * Math.Sin(ci * RADPERDEG))
            x3 = (OOx2 * Math.Cos(ci * RADPERDEG)) - (OOY2 * Math.Sin(ci * RADPERDEG))
        End If

        x1 = cr + (x3 * 2)
        y1 = ct - (y2 * 2)
        x1 = x1 - (zy * 2)
        y1 = y1 + (zx * 2)
    End Sub
	
	
    ''' <summary>
    ''' Projects latitude A and longitude O for cnet: X gets the vertical offset from latitude and Y
    ''' the horizontal offset from longitude. "m" uses the galls formula, "mSanson" and "moll" their
    ''' own; any other cnet leaves X and Y as passed in.
    ''' </summary>
    Public Sub line5000(ByRef RPITCH As Object, ByRef RDIP As Object, ByRef X As Object, ByRef Y As Object, ByRef z As Object, ByRef zo As Object, ByRef A As Object, ByRef O As Object)

        'Note that this routine returns y,x NOT X, Y coordinates.

        Dim BB As Object
        Dim AA As Object
        If cnet = "m" Then
            BB = ((6.28318530717958 * circ * (Math.Cos(0.7853981633974475))) / 360)
            AA = (circ * (Math.Sin(A * RADPERDEG)) * (1 + Math.Cos(0.7853981633974475))) / (1 + Math.Cos(A * RADPERDEG))
            Y = ((-1 * BB) * O) / 2
            X = AA / 2


        ElseIf cnet = "mSanson" Then

            Y = (0.4 * circ * O * RADPERDEG * (Math.Cos((A * RADPERDEG)))) * -1
            X = (0.4 * circ * A * RADPERDEG)


        ElseIf cnet = "moll" Then

            Y = (0.4 * circ * 2 * Math.Sqrt(2) * (Math.Cos((A * RADPERDEG))) * ((O * RADPERDEG) / pi)) * -1
            X = (0.4 * circ * Math.Sqrt(2)) * (Math.Sin((A * RADPERDEG)))

        Else

        End If


    End Sub
    ''' <summary>
    ''' Turns the points buffered in pts into one polyline with the current lineW and empties the
    ''' buffer. One buffered point (mdcount 2) is dropped unseen, since mdcount/2 must exceed 1.
    ''' </summary>
    Public Sub add_object_net()
        Dim farge As Object
        If mdcount = 0 Then

            Exit Sub
        Else


            If mdcount / 2 > 1 Then

                ' An object of type 8 is added with zero bounds, and SetParams then fills it with
                ' mdcount/2 points from pts.
                MDraw.AddObject(8, 0, 0, 0, 0)
                MDraw.SetParams(0, mdcount / 2, pts, 0)

                MDraw.LineWidth = lineW
                MDraw.LineColor = System.Drawing.ColorTranslator.FromOle(farge)

            End If

            mdcount = 0
        End If
    End Sub
    ''' <summary>
    ''' Same flush as add_object_net, without setting a line colour.
    ''' </summary>
    Public Sub add_object()


        If mdcount = 0 Then

            Exit Sub
        Else


            If mdcount / 2 > 1 Then
                MDraw.AddObject(8, 0, 0, 0, 0)
                MDraw.SetParams(0, mdcount / 2, pts, 0)
                MDraw.LineWidth = lineW


            End If

            mdcount = 0
        End If

    End Sub
	
	''' <summary>
	''' Saves the drawing to a chosen file; cancelling leaves files empty and returns without
	''' saving.
	''' </summary>
	Public Sub mnusavess_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnusavess.Click

        Dim cd9 As New SaveFileDialog

        With cd9
            .Title = "Save Picture to Vector File"
            .Filter = "Supported Formats|*.wmf|Picture File (*.wmf)|*.wmf"
            .CheckFileExists = False
            .FileName = "*.wmf"
        End With

        'Show 'Save As' dialog, only execute on click of OK button
        Dim files As Object
        If cd9.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            files = cd9.FileName

        Else
            files = ""
        End If

        'Dispose the Save As Dialog box

        cd9.Dispose()

        ' Only the path string is used after the dialog is disposed.
        If files.ToString = "" Then Exit Sub

        MDraw.SavePicture(files, 0)


    End Sub

	''' <summary>
	''' CheckedChanged fires for the button being cleared as well as the one being set, so testing
	''' Checked gives one redraw per choice.
	''' </summary>
	Private Sub Option1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option1.CheckedChanged
		If eventSender.Checked Then
			
			cnet = "moll"

            Call redraw()

		End If
	End Sub

	Private Sub Option2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option2.CheckedChanged
		If eventSender.Checked Then
			cnet = "galls"
            Call redraw()
		End If
	End Sub

	''' <summary>
	''' Load checks this button for any cnet other than "moll" and "galls", so such a value becomes
	''' "mSanson".
	''' </summary>
	Private Sub Option3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option3.CheckedChanged
		If eventSender.Checked Then
			cnet = "mSanson"
            Call redraw()

		End If
	End Sub
	
	''' <summary>
	''' Applies the value only at EndScroll, so dragging the thumb does not rezoom until it is
	''' released.
	''' </summary>
	Private Sub HScroll1_Scroll(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ScrollEventArgs) Handles HScroll1.Scroll
		
		Select Case eventArgs.Type
			Case System.Windows.Forms.ScrollEventType.EndScroll
				
                Call HScroll1_Change(eventArgs.NewValue)
		End Select
	End Sub
	
	
End Class
