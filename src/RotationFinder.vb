''' <summary>
''' Builds a rotation for each id in the global par table as at a given time, writes them to the
''' global rot table, then resolves each one through its chain of associated ids into a total
''' rotation. rotfnd walks par in order and stores a record whose time matches exactly, or
''' interpolates between the records just before and just after the time. rt maps each id to its rot
''' row. Rotations are a pole's latitude and longitude plus a turn angle, all in degrees. adder
''' composes two of them through quaternions, using ARCOS for the inverse cosine.
''' </summary>
Module RotationFinder
    ''' <summary>
    ''' inc returns the count of rot rows written; a negative time returns before inc is reset,
    ''' leaving it and rot untouched.
    ''' </summary>
    Public Sub rotfnd(ByRef time, ByRef inc)

        Dim ramt, rphi, rthet As Double
        Dim i As Integer
        Dim incl, setamt, setphit, setthet, bamt, bphi, bthet As Double
        Dim setmirr, mirr, sliding, ass, pos As Integer
        Dim a2, t2 As Double
        Dim t1, assoc As Integer
        Dim p2, thot, dp1, p1 As Double
        ' Indexed by id, so ids must lie in 0..9999.
        Dim rt(9999) As Integer
        Dim rottim, ttot As Double
        If time < 0 Then Exit Sub


        inc = 0 : i = 0 : assoc = 0 : sliding = 0
        ttot = 0 : p1 = 0 : thot = 0 : t2 = 0
        ' Each pass saves the current record as previous before reading on, so the code relies on
        ' each id's records being contiguous and ascending in time.
        Do
            mirr = sliding
            rottim = ttot
            p2 = thot
            dp1 = p1
            a2 = t2
            t1 = assoc
nextpar:        i = i + 1
            If i > parlen Then Exit Do
            sliding = par(1, i)
            ttot = par(2, i)
            thot = par(3, i)
            p1 = par(4, i)
            t2 = par(5, i)
            assoc = par(6, i)
            ' Jumping to nextpar also skips saving previous values, so a 999 record never becomes
            ' the interpolation start.
            If sliding = 999 Then GoTo nextpar
            If ttot - time < 0 Then GoTo nextiter
            If ttot - time > 0 Then GoTo getout


' rot columns are amount, phi, theta, associated id and id.
rotadd:         inc = inc + 1 : rot(inc, 1) = thot : rot(inc, 2) = p1
            rot(inc, 3) = t2 : rot(inc, 4) = assoc : rot(inc, 5) = sliding


            rt(sliding) = inc
            mirr = sliding
            ' nextrec skips this id's remaining records, so each id gets one row.
            GoTo nextrec


getout:         If t1 <> assoc Then _
            If t1 <> assoc Then frmOrtho.List1.Items.Add _
            ("ROT ERR:" & sliding & " " & t1 & " " & assoc)


            ' Fraction of the gap still ahead: previous at 10, next at 20 and time 12 give 0.8; 0
            ' yields the next record, 1 the previous.
            incl = (ttot - time) / (ttot - rottim)
            setamt = thot : setphit = p1 : setthet = t2
            bamt = p2 : bphi = dp1 : bthet = a2


            ' Negating theta inverts the next rotation, giving the rotation that carries next to
            ' previous.
            adder(setamt, setphit, -setthet, bamt, bphi, bthet, _
                  ramt, rphi, rthet)


            ' Scaling only the angle keeps that pole; composing the scaled rotation back onto next
            ' below gives the interpolated rotation.
            rthet = rthet * incl
            setamt = thot : setphit = p1 : setthet = t2
            bamt = ramt : bphi = rphi : bthet = rthet


            adder(setamt, setphit, setthet, bamt, bphi, bthet, _
                  ramt, rphi, rthet)


            ' Stored under the previous record's id and association.
            inc = inc + 1 : rot(inc, 1) = ramt : rot(inc, 2) = rphi
            rot(inc, 3) = rthet : rot(inc, 4) = t1 : rot(inc, 5) = mirr


            rt(mirr) = inc
nextrec:        i = i + 1
            If i > parlen Then Exit Do
            sliding = par(1, i)
            ttot = par(2, i)
            thot = par(3, i)
            p1 = par(4, i)
            t2 = par(5, i)
            assoc = par(6, i)
            If sliding = 999 Then GoTo nextrec
            If sliding = mirr Then GoTo nextrec
            ' Otherwise the loop restarts with this record saved as previous.
            If ttot = time Then GoTo rotadd
nextiter:   Loop
        ' Each row is composed along its association chain via rt until an id of 0. Finished rows
        ' get column 4 set to 0, so a chain reaching an earlier row stops there, that row already
        ' being total.
        For setmirr = 1 To inc
            setamt = rot(setmirr, 1) : setphit = rot(setmirr, 2)
            setthet = rot(setmirr, 3) : ass = Int(rot(setmirr, 4))
            If ass = 0 Then GoTo novar
            pos = rt(ass)
            bamt = rot(pos, 1) : bphi = rot(pos, 2) : bthet = rot(pos, 3)
redo:           adder(setamt, setphit, setthet, bamt, bphi, bthet, _
                  ramt, rphi, rthet)
            ass = Int(rot(pos, 4))
            If ass = 0 Then GoTo store
            pos = rt(ass)
            setamt = ramt : setphit = rphi : setthet = rthet
            bamt = rot(pos, 1) : bphi = rot(pos, 2) : bthet = rot(pos, 3)
            GoTo redo
novar:          ramt = setamt : rphi = setphit : rthet = setthet
store:          rot(setmirr, 1) = ramt : rot(setmirr, 2) = rphi
            rot(setmirr, 3) = rthet : rot(setmirr, 4) = 0
        Next
    End Sub

    ''' <summary>
    ''' Writes the composition into amt, phit and thett; the identity comes back as pole 90, 0 with
    ''' angle 0.
    ''' </summary>
    Public Sub adder(ByRef a1, ByRef P1, ByRef t1, _
                     ByRef a2, ByRef p2, ByRef t2, _
                     ByRef amt, ByRef phit, ByRef thett)
        Dim rd As Single = Math.Atan(1) * 4 / 180
        Dim pi As Single = Math.Atan(1) * 4

        Dim cx, cy, cz As Single
        Dim ex, ey, ez, bp, bt
        Dim q1w, q1x, q1y, q1z, q2w, q2x, q2y, q2z
        Dim qw, qz, w As Single
        Dim qx, qy
        ' The same pole with opposite angles cancels out.
        If a1 = a2 And P1 = p2 And t1 = -t2 Then
            amt = 90 : phit = 0 : thett = 0
            GoTo fin
        End If
        If t1 = 0 And t2 = 0 Then
            amt = 90 : phit = 0 : thett = 0
            GoTo fin
        End If

        ' A zero angle is the identity, so the other rotation is returned as is.
        If Math.Abs(t1) = 0 Then
            amt = a2
            phit = p2
            thett = t2
            GoTo fin
        End If
        If Math.Abs(t2) = 0 Then
            amt = a1
            phit = P1
            thett = t1
            GoTo fin
        End If

        cx = a1 * rd
        cy = P1 * rd
        cz = t1 * rd

        ' A negative angle becomes positive about the antipode (latitude negated, longitude plus
        ' pi), and one above pi becomes 2pi minus it, keeping angles in 0..pi.
        If cz < 0 Then
            cz = -cz
            cx = -cx
            cy = cy + pi
        Else
            If pi - cz < 0 Then
                cz = 2 * pi - cz
                cx = -cx
                cy = cy + pi
            End If
        End If

        ex = (a2) * rd
        ey = (p2) * rd
        ez = t2 * rd

        If ez < 0 Then
            ez = -ez
            ex = -ex
            ey = ey + pi
        Else
            If pi - ez < 0 Then
                ez = 2 * pi - ez
                ex = -ex
                ey = ey + pi
            End If
        End If

        ' Colatitude; the quaternions are cos(angle/2) plus sin(angle/2) times the unit axis.
        bp = pi / 2 - cx
        bt = pi / 2 - ex
        q1w = Math.Cos(cz / 2)
        q1x = Math.Sin(cz / 2) * Math.Sin(bp) * Math.Cos(cy)
        q1y = Math.Sin(cz / 2) * Math.Sin(bp) * Math.Sin(cy)
        q1z = Math.Sin(cz / 2) * Math.Cos(bp)
        q2w = Math.Cos(ez / 2)
        q2x = Math.Sin(ez / 2) * Math.Sin(bt) * Math.Cos(ey)
        q2y = Math.Sin(ez / 2) * Math.Sin(bt) * Math.Sin(ey)
        q2z = Math.Sin(ez / 2) * Math.Cos(bt)


        ' Hamilton product q1·q2.
        qw = q1w * q2w - q1x * q2x - q1y * q2y - q1z * q2z
        qx = q1w * q2x + q1x * q2w - q1y * q2z + q1z * q2y
        qy = q1w * q2y + q1x * q2z + q1y * q2w - q1z * q2x
        qz = q1w * q2z - q1x * q2y + q1y * q2x + q1z * q2w


        ' q and -q are the same rotation; non-negative qw keeps the angle in 0..pi.
        If qw < 0 Then qw = -qw : qx = -qx : qy = -qy : qz = -qz
        thett = 2 * ARCOS(qw)
        ' Avoids dividing by zero below.
        If thett = 0 Then thett = 0.00001#
        w = qz / Math.Sin(thett / 2)

        ' w is the axis's z component, so this is the pole latitude.
        amt = pi / 2 - ARCOS(w)
        ' Atan covers only -pi/2..pi/2; the signs of qx and qy restore the quadrant.
        phit = Math.Atan(qy / qx)
        If qx < 0 Then If qy < 0 Then phit = _
           phit - pi Else phit = phit + pi

        amt = amt / rd : thett = thett / rd : phit = phit / rd
        ' A southern pole is swapped for its antipode with the angle negated, keeping latitude
        ' non-negative.
        If amt < 0 Then amt = -amt : thett = -thett : If _
        phit <= 0 Then phit = phit + 180 Else phit = phit - 180
fin:
    End Sub


    ''' <summary>
    ''' Returns arccos(w) in radians: the polynomial approximates arcsin(|w|), w's sign is restored,
    ''' and pi/2 minus it is returned. w = 0 gives nearly pi/2; w ≥ 1 gives 0 and w ≤ -1 gives pi.
    ''' </summary>
    Function ARCOS(ByRef w As Single) As Object
        Const halfpi = 1.570796326794895
        Dim a, b, c1, d, e1, f, g, h, i, j, arcostan

        If w < 0 Then a = -w Else a = w

        If 1 - a <= 0 Then
            ARCOS = halfpi
        Else
            b = Math.Sqrt(1 - a)
            c1 = -b * 1.570796
            d = b * 0.214599 * a
            e1 = -b * 0.088979 * a ^ 2
            f = b * 0.050174 * a ^ 3
            g = -b * 0.030892 * a ^ 4
            h = b * 0.017088 * a ^ 5
            i = -b * 0.00667 * a ^ 6
            j = b * 0.001262 * a ^ 7
            ARCOS = j + i + h + g + f + e1 + d + c1 + halfpi
        End If
        If w < 0 Then arcostan = -ARCOS Else arcostan _
        = ARCOS
        ARCOS = halfpi - arcostan
    End Function
End Module
