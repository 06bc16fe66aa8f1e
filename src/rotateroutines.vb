' Holds the program's shared state as public module arrays and values, together with spherical
' geometry helpers that take and return angles in degrees. RotateX, RotateY and RotateZ turn a
' cartesian point about one axis in place. CARTESIAN converts a radius and two angles to x, y and
' z, and ARC uses it to measure the angle between two directions. Rotate turns every valid point
' in the longitude and latitude buffers about a pole by a given angle. rotate_point applies the
' same math to a single point.
Option Strict Off
Option Explicit On
Module RotateRoutines

	Public Const pi As Double = 3.14159265358979
	Public Const RADPERDEG As Double = 0.017453292519943278
	''' <summary>
	''' Working buffer for Rotate, in degrees. It is rotated in place for indexes 0 through lencon.
	''' </summary>
	Public longitude(35000) As Single
	Public latitude(35000) As Single
	''' <summary>
	''' Last index Rotate processes, not a count. A value of 0 still rotates entry 0.
	''' </summary>
	Public lencon As Short
	Public StoreLat(1500,30000) As Single
	Public StoreLong(1500,30000) As Single
	Public StoreLencon(1500) As Short
	Public PlateId(1500) As Short
	Public DigLong(1000) As Single
	Public DigLat(1000) As Single
	Public DigLen As Short
	Public FirstLat As Object
	Public FirstLong As Object
    Public DrawLineWidth As Single
    Public grd(2,1500) As Object
    Public lengrd As Short
    Public lenbugs As Short
	Public mdcount As Object
	Public DisplayMode As String
    Public MagLayer As String
    Public LIPLayer As String
    Public AUXLayer As String
    Public username As String
    Public selplate As Short
	Public plates As Short
	Public plateDT(1500) As String
	Public PLon As Object
	Public PLat As Object
	Public Omeg As Object
	Public FeaturePos As Short
	Public LenImpact As Short
    Public Impact(5,200) As Object
	Public PlateCol(1500) As Integer
    Public PlateName(1500) As String
    ''' <summary>
    ''' Same value as RADPERDEG.
    ''' </summary>
    Public Const pie As Double = 0.017453292519943278
	Public absolute_frame As String
    Public LipText(2500) As String
    Public LipFile As String
    Public MagFile As String
	Public Future As Single
	Public absolute_caption As String
	Public PlateON(1500) As Object
	Public PlateFrom(1500) As Object
    Public PlateTo(1500) As Object
    Public RecFromTable As Object
	Public absolute_Id As Short
	Public rottext(4500) As String
	Public par(6,4500) As Single
	Public locatefound As Object
    Public PlateTime As Object
	Public filename As String
	Public Africa As String
	Public DTopo(500) As Object
    Public LenDTopo As Object
	Public hottext(100) As String
    Public rot(1000,5) As Double
    Public PlateObject As Object
    Public PlateType As Object
	Public inc As Object
	Public Col_Code(50) As Object
	Public filter_Renamed(10) As Short
    Public StartTime As Single
	Public EndTime As Single
    Public Steps As Single
    Public LipCenterFile As String
    Public bugs(6,400) As Object
    Public bugslong(400) As Object
    Public bugslat(400) As Object
    Public bugstext(400) As Object
    Public bugfile As String
	Public CMBContour As String
    Public net_color As String
    Public centX As Object
    Public centY As Object
    Public bugsw As Object
	Public StoreMem As Boolean
	Public AppRoot As String
    Public cnet As String
	Public DynTopoFile As String
	Public HotspotFile As String
    Public FeatureFile As String
    Public RotationFile As String
	Public worldproj As String
	Public manipulate As Short
	Public DataTypes As String
	Public selected_datatype As String
	Public PlateValues As String
	Public parlen As Short
	Public vgp As Object
	Public selected_plate As Object
	Public locate As Object
	Public locateverdi As Object
    Public locateID As Object

	''' <summary>
	''' Rotates Y and z about the x axis by Angle degrees through ByRef and leaves X unchanged. Both
	''' new values are computed before either is stored, because otherwise the second formula would
	''' read an already updated coordinate.
	''' </summary>
	Public Sub RotateX(ByRef X As Object, ByRef Y As Object, ByRef z As Object, ByRef Angle As Object)
		Dim NewX As Double
		Dim NewZ As Double
		Dim NewY As Double
		Dim CosA As Double
		Dim SinA As Double

		Dim rad As Double
		rad = Angle * RADPERDEG
		CosA = Math.Cos(rad)
		SinA = Math.Sin(rad)
		NewY = Y * CosA - z * SinA
		NewZ = z * CosA + Y * SinA
		z = NewZ
		Y = NewY
	End Sub
	
	''' <summary>
	''' Rotates X and z about the y axis. For Angle 90 the point (1,0,0) becomes (0,0,-1).
	''' </summary>
	Public Sub RotateY(ByRef X As Object, ByRef Y As Object, ByRef z As Object, ByRef Angle As Object)
		Dim NewX As Double
		Dim NewZ As Double
		Dim NewY As Double
		Dim CosA As Double
		Dim SinA As Double

		Dim rad As Double
		rad = Angle * RADPERDEG
		CosA = Math.Cos(rad)
		SinA = Math.Sin(rad)
		NewX = X * CosA + z * SinA
		NewZ = z * CosA - X * SinA
		z = NewZ
		X = NewX
	End Sub
	
	''' <summary>
	''' Rotates X and Y about the z axis. For Angle 90 the point (1,0,0) becomes (0,1,0).
	''' </summary>
	Public Sub RotateZ(ByRef X As Object, ByRef Y As Object, ByRef z As Object, ByRef Angle As Object)
		Dim NewX As Double
		Dim NewZ As Double
		Dim NewY As Double
		Dim CosA As Double
		Dim SinA As Double

		Dim rad As Double
		rad = Angle * RADPERDEG
		CosA = Math.Cos(rad)
		SinA = Math.Sin(rad)
		NewX = X * CosA - Y * SinA
		NewY = Y * CosA + X * SinA
		Y = NewY
		X = NewX
	End Sub
	
	''' <summary>
	''' Converts Radius and an Angle in degrees to X and Y. Radius 2 with Angle 90 gives about
	''' (0,2).
	''' </summary>
	Public Sub PolToRec(ByRef Radius As Object, ByRef Angle As Object, ByRef X As Object, ByRef Y As Object)
		Dim Rain As Double
		Dim ang1 As Double

		Rain = Angle * RADPERDEG
		X = Radius * Math.Cos(Rain)
		Y = Radius * Math.Sin(Rain)
	End Sub
	
	''' <summary>
	''' dec turns from the x axis toward y, and inc lifts out of the xy plane. Radius 1, dec 0, inc
	''' 90 gives (0,0,1).
	''' </summary>
	Sub CARTESIAN(ByRef Radius As Object, ByRef dec As Object, ByRef inc As Object, ByRef X As Object, ByRef Y As Object, ByRef z As Object)
		X = Radius * Math.Cos(dec * RADPERDEG) * Math.Cos(inc * RADPERDEG)
		Y = Radius * Math.Sin(dec * RADPERDEG) * Math.Cos(inc * RADPERDEG)
		z = Radius * Math.Sin(inc * RADPERDEG)
	End Sub
	
	''' <summary>
	''' Sets arcangle to the angle between directions (d1,i1) and (d2,i2) in radians divided by deg,
	''' so passing RADPERDEG yields degrees. Identical inputs return 0 at once.
	''' </summary>
	Sub ARC(ByRef deg As Object, ByRef d1 As Object, ByRef i1 As Object, ByRef d2 As Object, ByRef i2 As Object, ByRef arcangle As Object)
        Dim x1, y1, z1, x2, y2, z2, rn As Double
        Dim sca As Double
        If d1 = d2 And i1 = i2 Then
            arcangle = 0
            Exit Sub
        End If
		CARTESIAN(1,d1,i1,x1,y1,z1)
		CARTESIAN(1,d2,i2,x2,y2,z2)
		' For two unit vectors the dot product is the cosine of the angle between them.
		sca = ((x1 * x2) + (y1 * y2) + (z1 * z2))
		' A dot product of exactly 1 or -1 would make the square root zero, so 0 is returned for
		' 1 and 180 degrees for -1, the antipodal points.
		If sca = 1 Then
			arcangle = 0
		ElseIf sca = -1 Then
			arcangle = pi / deg
		Else
			' The expression -atan(s/sqrt(1-s²)) + pi/2 equals arccos(s). For directions 90
			' degrees apart s is 0, which gives pi/2 before the division by deg.
			arcangle = -Math.Atan(sca / Math.Sqrt(-sca * sca + 1)) + (pi / 2)
            arcangle = arcangle / deg
		End If

	End Sub
	''' <summary>
	''' Rotates each valid point of longitude and latitude, indexes 0 through lencon, in place about
	''' the pole at PLat, PLon by Omeg degrees. For example, a pole at latitude 90 with Omeg 30
	''' turns the point (0,0) into longitude 30, latitude 0.
	''' </summary>
	Public Sub Rotate(ByRef PLat As Object, ByRef PLon As Object, ByRef Omeg As Object)
		Dim vx As Double
		Dim vy As Double
		Dim vz As Double
		Dim vx1 As Double
		Dim vy1 As Double
		Dim vz1 As Double

        Dim M1, M2, M3, M4, M5, M6, M7, M8, M9, M10, M11, M12 As Double

		Dim j As Integer
        Dim deglon As Double
        Dim deglat As Double
        Dim Xazi As Double
		Dim omega As Double

		Dim rlon As Double
		Dim rlat As Double
		Dim pi As Double
        pi = Math.Atan(1) * 4
        rlat = PLat * pi / 180 'rimer mklat = Breddevinkel på rotasjonspolen
        rlon = PLon * pi / 180 'rimet meter lang=Lengdegrad på rotasjonspolen
		omega = Omeg * pi / 180

		For j = 0 To lencon
	
            If Math.Abs(longitude(j)) < 360 Then 'Invalid datapoints have long=-999
				deglon = longitude(j) * pi / 180
				deglat = latitude(j) * pi / 180
				vx = Math.Cos(deglon) * Math.Cos(deglat)
				vy = Math.Sin(deglon) * Math.Cos(deglat)
				vz = Math.Sin(deglat)
				' M1 to M3 are the pole's unit vector, and M4 to M12 are the rows of the 3x3
				' matrix that rotates by omega about that axis.
				M1 = Math.Cos(rlon) * Math.Cos(rlat)
				M2 = Math.Sin(rlon) * Math.Cos(rlat)
				M3 = Math.Sin(rlat)
				M4 = M1 * M1 * (1 - Math.Cos(omega)) + Math.Cos(omega)
				M5 = M1 * M2 * (1 - Math.Cos(omega)) - M3 * Math.Sin(omega)
				M6 = M1 * M3 * (1 - Math.Cos(omega)) + M2 * Math.Sin(omega)
				M7 = M2 * M1 * (1 - Math.Cos(omega)) + M3 * Math.Sin(omega)
				M8 = M2 * M2 * (1 - Math.Cos(omega)) + Math.Cos(omega)
				M9 = M2 * M3 * (1 - Math.Cos(omega)) - M1 * Math.Sin(omega)
				M10 = M3 * M1 * (1 - Math.Cos(omega)) - M2 * Math.Sin(omega)
				M11 = M3 * M2 * (1 - Math.Cos(omega)) + M1 * Math.Sin(omega)
				M12 = M3 * M3 * (1 - Math.Cos(omega)) + Math.Cos(omega)
				' Multiplying the point's unit vector by the matrix gives its rotated position.
				vx1 = M4 * vx + M5 * vy + M6 * vz
				vy1 = M7 * vx + M8 * vy + M9 * vz
				vz1 = M10 * vx + M11 * vy + M12 * vz
				' Nudging exact 0 and ±1 keeps vy1/vx1 and the square root below from dividing by
				' zero.
				If vx1 = 0 Then vx1 = 0.0000001
				If vy1 = 0 Then vy1 = 0.0000001
				If vz1 = 1 Then vz1 = 0.9999999
				If vz1 = -1 Then vz1 = -0.9999999
				' atan(z/sqrt(1-z²)) is arcsin(z), so the latitude falls in -90..90.
				deglat = (180 * Math.Atan(vz1 / Math.Sqrt(-vz1 * vz1 + 1)) / pi)
				deglon = (180 * Math.Atan(vy1 / vx1) / pi)
				' atan only returns -90..90, so the signs fix the quadrant. vx1 -0.5 with vy1 0.5
				' gives -45+180 = 135. vx1 -0.5 with vy1 -0.5 gives 45+180 = 225, which the wrap
				' below turns into -135. The final longitude lies in -180..180.
				If vx1 < 0 And vy1 < 0 Then deglon = deglon + 180
				If vx1 < 0 And vy1 > 0 Then deglon = deglon + 180
				If vx1 > 0 And vy1 < 0 Then deglon = deglon + 360
				If deglon > 180 Then
					deglon = deglon - 360
				End If
				' The input is overwritten, so calling again rotates the same points further.
				longitude(j) = deglon
				latitude(j) = deglat
			End If
		Next 
	End Sub

    ''' <summary>
    ''' Single-point form of Rotate using the same math, updating latpoint and longpoint through
    ''' ByRef. A longpoint of magnitude 360 or more leaves both values as given.
    ''' </summary>
    Public Sub rotate_point(ByRef PLat As Object, ByRef PLon As Object, ByRef Omeg As Object, ByRef latpoint As Object, ByRef longpoint As Object)

        Dim vx As Double
        Dim vy As Double
        Dim vz As Double
        Dim vx1 As Double
        Dim vy1 As Double
        Dim vz1 As Double

        Dim M1, M2, M3, M4, M5, M6, M7, M8, M9, M10, M11, M12 As Double

        Dim deglon As Double
        Dim deglat As Double
        Dim omega As Double
        Dim rlon As Double
        Dim rlat As Double
        Dim pi As Double

        pi = Math.Atan(1) * 4
        rlat = PLat * pi / 180 'rimer mklat = Breddevinkel på rotasjonspolen
        rlon = PLon * pi / 180 'rimet meter lang=Lengdegrad på rotasjonspolen
        omega = Omeg * pi / 180 'omeg = Rotasjonsvinkel

        If Math.Abs(longpoint) < 360 Then 'Invalid datapoints have long=-999
            deglon = longpoint * pi / 180
            deglat = latpoint * pi / 180
            vx = Math.Cos(deglon) * Math.Cos(deglat)
            vy = Math.Sin(deglon) * Math.Cos(deglat)
            vz = Math.Sin(deglat)
            M1 = Math.Cos(rlon) * Math.Cos(rlat)
            M2 = Math.Sin(rlon) * Math.Cos(rlat)
            M3 = Math.Sin(rlat)
            M4 = M1 * M1 * (1 - Math.Cos(omega)) + Math.Cos(omega)
            M5 = M1 * M2 * (1 - Math.Cos(omega)) - M3 * Math.Sin(omega)
            M6 = M1 * M3 * (1 - Math.Cos(omega)) + M2 * Math.Sin(omega)
            M7 = M2 * M1 * (1 - Math.Cos(omega)) + M3 * Math.Sin(omega)
            M8 = M2 * M2 * (1 - Math.Cos(omega)) + Math.Cos(omega)
            M9 = M2 * M3 * (1 - Math.Cos(omega)) - M1 * Math.Sin(omega)
            M10 = M3 * M1 * (1 - Math.Cos(omega)) - M2 * Math.Sin(omega)
            M11 = M3 * M2 * (1 - Math.Cos(omega)) + M1 * Math.Sin(omega)
            M12 = M3 * M3 * (1 - Math.Cos(omega)) + Math.Cos(omega)
            vx1 = M4 * vx + M5 * vy + M6 * vz
            vy1 = M7 * vx + M8 * vy + M9 * vz
            vz1 = M10 * vx + M11 * vy + M12 * vz
            If vx1 = 0 Then vx1 = 0.0000001
            If vy1 = 0 Then vy1 = 0.0000001
            ' Same clamping as in Rotate: it keeps the arcsin and arctan forms below from dividing
            ' by zero.
            If vz1 = 1 Then vz1 = 0.9999999
            If vz1 = -1 Then vz1 = -0.9999999
            deglat = (180 * Math.Atan(vz1 / Math.Sqrt(-vz1 * vz1 + 1)) / pi)
            deglon = (180 * Math.Atan(vy1 / vx1) / pi)
            If vx1 < 0 And vy1 < 0 Then deglon = deglon + 180
            If vx1 < 0 And vy1 > 0 Then deglon = deglon + 180
            ' Fourth-quadrant results get 360 added and are then wrapped back into -180..180.
            If vx1 > 0 And vy1 < 0 Then deglon = deglon + 360
            If deglon > 180 Then
                deglon = deglon - 360
            End If
            longpoint = deglon
            latpoint = deglat
        End If
    End Sub
End Module
