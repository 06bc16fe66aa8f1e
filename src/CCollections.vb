' Defines three point-based shape types that work together. CPoint holds one coordinate pair and
' implements _IShape with a zero-size extent. It measures distance to another CPoint, a CPolyLine
' or a CPolygon, walking their CPart children and each part's points. CPart is an ordered
' collection of CPoint that keeps a CRect bounding box in step with its points. CMultiPoint is a
' loose set of points exposed through _IShape, with its own extent and null flag. All collections
' are VB Collections, so Item and Remove use 1-based indices, and each object is built empty by
' New and filled through Add.
Option Strict Off
Option Explicit On
Imports System.Math
Friend Class CPart
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Points of the part in insertion order; Item and Remove pass their 1-based index straight to
    ''' this Collection.
    ''' </summary>
    Private part As Collection
    ''' <summary>
    ''' Bounding box of the points: Add widens it and Remove rebuilds it, while the public edge
    ''' setters write to it directly without touching the points.
    ''' </summary>
    Private Extent As CRect

    Public Property Left_Renamed() As Double
        Get
            Left_Renamed = Extent.Left_Renamed
        End Get
        Set(ByVal aleft As Double)
            Extent.Left_Renamed = aleft
        End Set
    End Property
    Public Property Right_Renamed() As Double
        Get
            Right_Renamed = Extent.Right_Renamed
        End Get
        Set(ByVal aright As Double)
            Extent.Right_Renamed = aright
        End Set
    End Property
    Public Property Top() As Double
        Get
            Top = Extent.Top
        End Get
        Set(ByVal atop As Double)
            Extent.Top = atop
        End Set
    End Property
    Public Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
        Set(ByVal abottom As Double)
            Extent.Bottom = abottom
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = part.Count
        End Get
    End Property

    ''' <summary>
    ''' Index is 1-based as in the underlying Collection; under Option Strict Off the stored object
    ''' is returned as CPoint without an explicit cast.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As CPoint
        Item = part.Item(index)
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = part.GetEnumerator
    End Function

    ''' <summary>
    ''' After removal the extent is rebuilt by scanning every remaining point: the first sets all
    ''' four edges, later ones widen them. Example: points (0,0), (5,2), (3,-1); removing index 2
    ''' leaves left 0, right 3, bottom -1, top 0.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        Dim apoint As CPoint
        Dim x As Integer


        part.Remove(index)
        x = 1
        For Each apoint In part
            If x = 1 Then
                Extent.Left_Renamed = apoint.X
                Extent.Right_Renamed = apoint.X
                Extent.Bottom = apoint.Y
                Extent.Top = apoint.Y
            Else
                ' The Else nesting is enough because Left never exceeds Right once set, so one
                ' point cannot be both left of Left and right of Right; the same holds for Bottom
                ' and Top.
                If apoint.X < Extent.Left_Renamed Then
                    Extent.Left_Renamed = apoint.X
                Else
                    If apoint.X > Extent.Right_Renamed Then Extent.Right_Renamed = apoint.X
                End If
                If apoint.Y < Extent.Bottom Then
                    Extent.Bottom = apoint.Y
                Else
                    If apoint.Y > Extent.Top Then Extent.Top = apoint.Y
                End If
            End If
            x = x + 1
        Next apoint
    End Sub

    Public Sub Add(ByVal aPoint As CPoint)
        ' This method is used to add a point to a part
        If Not TypeName(aPoint) = "CPoint" Then Err.Raise(IShape.ERRORCODES.InvalidObject, "CPart::Add", "CPart can only accept objects of type CPoint")

        ' The first point is passed as both arguments of Extent.Make; later points only move an
        ' edge outward, so Add never shrinks the extent.
        If part.Count = 0 Then
            Extent.Make(aPoint, aPoint)
        Else
            If aPoint.X < Extent.Left_Renamed Then
                Extent.Left_Renamed = aPoint.X
            Else
                If aPoint.X > Extent.Right_Renamed Then Extent.Right_Renamed = aPoint.X
            End If
            If aPoint.Y < Extent.Bottom Then
                Extent.Bottom = aPoint.Y
            Else
                If aPoint.Y > Extent.Top Then Extent.Top = aPoint.Y
            End If
        End If
        ' The point is stored after the extent update, which is why part.Count is still 0 in the
        ' test above when the very first point arrives.
        part.Add(aPoint)
    End Sub
    ''' <summary>
    ''' Called from New, so part and Extent exist before any other member can be used.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        part = New Collection
        Extent = New CRect
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        part = Nothing
        Extent = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
''' <summary>
''' A flat set of points treated as one shape: Add keeps Extent in step, the private _IShape getters
''' report that extent and the null flag, and enumeration and Item go straight to the underlying
''' Collection.
''' </summary>
Friend Class CMultiPoint
    Implements _IShape
    Implements System.Collections.IEnumerable


    ''' <summary>
    ''' Starts from CRect.MakeEmpty in the constructor and is overwritten on all four edges by the
    ''' first Add.
    ''' </summary>
    Private Extent As CRect
    Private MULTIP As Collection
    ''' <summary>
    ''' Read through _IShape.IsNull; SetNull and _IShape.MakeNull both write it, and the constructor
    ''' clears it.
    ''' </summary>
    Private NullShape As Boolean

    Public ReadOnly Property Count() As Integer
        Get
            Count = MULTIP.Count
        End Get
    End Property
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal avalue As Boolean)
            NullShape = avalue
        End Set
    End Property

    ''' <summary>
    ''' These write-only setters let code in the same assembly set the extent directly, without
    ''' going through Add.
    ''' </summary>
    Friend WriteOnly Property Left_Renamed() As Double
        Set(ByVal aleft As Double)
            Extent.Left_Renamed = aleft
        End Set
    End Property

    Friend WriteOnly Property Right_Renamed() As Double
        Set(ByVal aright As Double)
            Extent.Right_Renamed = aright
        End Set
    End Property

    Friend WriteOnly Property Top() As Double
        Set(ByVal atop As Double)
            Extent.Top = atop
        End Set
    End Property

    Friend WriteOnly Property Bottom() As Double
        Set(ByVal abottom As Double)
            Extent.Bottom = abottom
        End Set
    End Property
    Private ReadOnly Property IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            IShape_Bottom = Extent.Bottom
        End Get
    End Property
    Private ReadOnly Property IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            IShape_Left_Renamed = Extent.Left_Renamed
        End Get
    End Property
    Private WriteOnly Property IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal avalue As Boolean)
            NullShape = avalue
        End Set
    End Property
    Private ReadOnly Property IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            IShape_Right_Renamed = Extent.Right_Renamed
        End Get
    End Property
    Private ReadOnly Property IShape_Top() As Double Implements _IShape.Top
        Get
            IShape_Top = Extent.Top
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = MULTIP.GetEnumerator
    End Function

    Public Function Item(ByVal index As Integer) As CPoint
        Item = MULTIP.Item(index)
    End Function

    ''' <summary>
    ''' Each edge is tested with its own If, unlike the nested form in CPart.Add; the outcome is the
    ''' same. Example: after (2,2), adding (1,5) gives left 1, right 2, bottom 2, top 5.
    ''' </summary>
    Public Sub Add(ByVal aPoint As CPoint)

        If TypeName(aPoint) = "CPoint" Then
            ' Count is zero only before the first point, so that point sets every edge and
            ' replaces whatever MakeEmpty left in Extent.
            If MULTIP.Count = 0 Then
                Extent.Left_Renamed = aPoint.X
                Extent.Right_Renamed = aPoint.X
                Extent.Bottom = aPoint.Y
                Extent.Top = aPoint.Y
            Else
                If aPoint.X < Extent.Left_Renamed Then Extent.Left_Renamed = aPoint.X
                If aPoint.X > Extent.Right_Renamed Then Extent.Right_Renamed = aPoint.X
                If aPoint.Y < Extent.Bottom Then Extent.Bottom = aPoint.Y
                If aPoint.Y > Extent.Top Then Extent.Top = aPoint.Y
            End If
        Else
            Err.Raise(IShape.ERRORCODES.InvalidObject, "CMultiPoint::Add", "CMultiPoint Add can only accept objects of type CPoints")
        End If
        MULTIP.Add(aPoint)

    End Sub

    Public Sub Remove(ByVal index As Integer)
        MULTIP.Remove(index)
    End Sub

    Private Function IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        ' This method is used to calculate the distance between a point and 
        ' any other shape

        MsgBox("NOT IMPLEMENTED")
        IShape_Distance = 0
    End Function

    ''' <summary>
    ''' Extent must be created before MakeEmpty can be called on it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Extent = New CRect
        Extent.MakeEmpty()
        MULTIP = New Collection
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        Extent = Nothing
        MULTIP = Nothing

    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class


'************************************************************************
'*
'* NAME:  Ccollections.CLS
'*
'* SYNOPSIS:
'*  Module that defines structures CPoint, CPart and classes
'*  CPolygon and CPolyline.
'*  In WalkAbout type style, we define a point as the minimal
'*  that can exist.
'*  Therefore, a point does not possess a collection of coordinates.
'*  A CPart consists of a collection of CPoints.  It defines a
'*  set of contiguous points.
'*  For CPolygon Object, we define it to be a collection of
'*  CParts.  Each CPart is connected to one another through
'*  a set of interior points.
'*  Implementing CPolygon this way, you can define four
'*  pieces of states:
'*   1.) Polygons with island inside them.
'*   2.) Polygon within a polygon but connected to each other
'*   3.) MultiPart polygon with a number of disconneted
'*      polygons.
'*   4.) MultiPart polygon with one or more multiply part
'*      polygon with or without islands inside them.
'*  This module also defines classes for handling polyline and polygons.
'*
'*************************************************************************

Friend Class CPoint
    Implements _IShape


    ''' <summary>
    ''' The _IShape extent getters return these, so a point reports Left equal to Right and Bottom
    ''' equal to Top.
    ''' </summary>
    Private Xcoord As Double
    Private Ycoord As Double
    ''' <summary>
    ''' Written by SetNull and _IShape.MakeNull; when set, IShape_Distance raises instead of
    ''' measuring.
    ''' </summary>
    Private NullShape As Boolean

    Public Property X() As Double
        Get
            X = Xcoord
        End Get
        Set(ByVal avalue As Double)
            Xcoord = avalue
        End Set
    End Property

    Public Property Y() As Double
        Get
            Y = Ycoord
        End Get
        Set(ByVal avalue As Double)
            Ycoord = avalue
        End Set
    End Property

    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal avalue As Boolean)
            NullShape = avalue
        End Set

    End Property
    Private ReadOnly Property IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            IShape_Bottom = Y
        End Get
    End Property
    Private ReadOnly Property IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            IShape_Left_Renamed = X
        End Get
    End Property
    Private WriteOnly Property IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal avalue As Boolean)
            NullShape = avalue
        End Set
    End Property
    Private ReadOnly Property IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            IShape_Right_Renamed = X
        End Get
    End Property
    Private ReadOnly Property IShape_Top() As Double Implements _IShape.Top
        Get
            IShape_Top = Y
        End Get
    End Property
    ''' <summary>
    ''' Casts the argument to _IShape to read its IsNull, then chooses a helper by TypeName. The
    ''' ByRef argument is assigned back the same object after the helper returns. Any other type
    ''' name leaves the result at the Double default of 0.
    ''' </summary>
    Private Function IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        Dim theShape As _IShape = aShape
        Dim shapetype As String
        Dim apoint As CPoint
        Dim apolyline As CPolyLine
        Dim apolygon As CPolygon


        ' Or evaluates both sides, so a null on either shape raises the NullShape error before any
        ' distance work.
        If theShape.IsNull Or NullShape Then
            Err.Raise(IShape.ERRORCODES.NullShape, "CPoint::IShape_Distance", "Cannot compute distance to a null shape")
        End If
        shapetype = TypeName(aShape)
        If shapetype = "CPoint" Then
            apoint = aShape
            IShape_Distance = DistanceToPoint(apoint)
            aShape = apoint
        ElseIf shapetype = "CPolyLine" Then
            apolyline = aShape
            IShape_Distance = DistanceToPolyLine(apolyline)
            aShape = apolyline
        ElseIf shapetype = "CPolygon" Then
            apolygon = aShape
            IShape_Distance = DistanceToPolygon(apolygon)
            aShape = apolygon
        End If

    End Function

    ''' <summary>
    ''' Example: this point (0,0) and aPoint (3,4) give Sqrt(9+16) = 5; identical coordinates return
    ''' 0 without taking the square root.
    ''' </summary>
    Private Function DistanceToPoint(ByRef aPoint As CPoint) As Double
        ' This method is used to calculate the distance from 
        ' the a point to this point

        If X = aPoint.X And Y = aPoint.Y Then
            DistanceToPoint = 0
        Else
            DistanceToPoint = Sqrt((X - aPoint.X) ^ 2 + (Y - aPoint.Y) ^ 2)
        End If

    End Function

    ''' <summary>
    ''' Works in two passes. The first finds the smallest distance to any vertex. The second
    ''' checks, in each part, the segments touching each vertex, and keeps a perpendicular
    ''' distance when it is smaller. With no parts the result is 0.
    ''' </summary>
    Private Function DistanceToPolyLine(ByRef aPolyLine As CPolyLine) As Double
        Dim distance As Double
        Dim tmppoint, StartPoint, EndPoint As CPoint
        Dim apoint As CPoint
        Dim apart As CPart
        Dim I, K, counter As Integer
        Dim found, hasNext As Boolean
        Dim dotproduct, mag, hyp, magx, magy, projx, projy As Double

        ' found makes the first vertex of the whole polyline seed distance; every later vertex, in
        ' any part, can only lower it.
        found = False
        For Each apart In aPolyLine
            counter = 0
            For Each apoint In apart
                counter = counter + 1

                If counter = 1 Then
                    If Not found Then

                        distance = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                        found = True
                    Else
                        hyp = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                        If hyp < distance Then distance = hyp
                    End If
                Else
                    hyp = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                    If hyp < distance Then distance = hyp
                End If
            Next apoint
        Next apart

        ' Second pass: for vertex K, EndPoint is the neighbour before it (item 2 for the first
        ' vertex) and tmppoint the neighbour after it, so every inner segment is tested once from
        ' each of its ends.
        For I = 1 To aPolyLine.Count
            apart = aPolyLine.Item(I)
            counter = apart.Count
            For K = 1 To counter

                If K = 1 Then
                    StartPoint = apart.Item(1)
                    EndPoint = apart.Item(2)
                    hasNext = False
                ElseIf K = counter Then
                    StartPoint = apart.Item(counter)
                    EndPoint = apart.Item(counter - 1)
                    hasNext = False
                Else
                    StartPoint = apart.Item(K)
                    EndPoint = apart.Item(K - 1)
                    tmppoint = apart.Item(K + 1)
                    hasNext = True
                End If

                ' dotproduct is the length of the projection of (this point minus StartPoint) onto
                ' the segment direction. Only when it is positive and the projection is shorter
                ' than the segment does the perpendicular foot lie between the ends, and only then
                ' is hyp a candidate. Example: Start (0,0), End (4,0), this point (1,3): mag 4,
                ' dotproduct 1, projection (1,0), hyp 3.
                magx = EndPoint.X - StartPoint.X
                magy = EndPoint.Y - StartPoint.Y
                mag = Sqrt(magx ^ 2 + magy ^ 2)
                dotproduct = (magx * (Xcoord - StartPoint.X) + magy * (Ycoord - StartPoint.Y)) / mag

                If dotproduct > 0 Then
                    projx = dotproduct * 1 / mag * magx
                    projy = dotproduct * 1 / mag * magy
                    If Sqrt(projx ^ 2 + projy ^ 2) < mag Then
                        hyp = Sqrt((Xcoord - StartPoint.X - projx) ^ 2 + (Ycoord - StartPoint.Y - projy) ^ 2)
                        If hyp < distance Then distance = hyp
                    End If
                End If

                ' hasNext is True only for inner vertices, which have a second neighbour at K+1.
                If hasNext Then
                    magx = tmppoint.X - StartPoint.X
                    magy = tmppoint.Y - StartPoint.Y
                    mag = Sqrt(magx ^ 2 + magy ^ 2)
                    dotproduct = (magx * (Xcoord - StartPoint.X) + magy * (Ycoord - StartPoint.Y)) / mag
                    If dotproduct > 0 Then
                        projx = dotproduct * 1 / mag * magx
                        projy = dotproduct * 1 / mag * magy
                        If Sqrt(projx ^ 2 + projy ^ 2) < mag Then
                            hyp = Sqrt((Xcoord - StartPoint.X - projx) ^ 2 + (Ycoord - StartPoint.Y - projy) ^ 2)
                            If hyp < distance Then distance = hyp
                        End If
                    End If
                End If
            Next K
        Next I
        DistanceToPolyLine = distance

    End Function

    ''' <summary>
    ''' Uses the same two passes as DistanceToPolyLine, but every vertex has two neighbour
    ''' segments. The result is the distance to the nearest boundary; no inside test
    ''' is made, so a point inside still gets a positive distance.
    ''' </summary>
    Private Function DistanceToPolygon(ByRef aPolygon As CPolygon) As Double
        Dim I, K, counter As Integer
        Dim found As Boolean
        Dim distance, hyp, dotproduct, magx, magy, mag, projx, projy As Double
        Dim tmppoint, StartPoint, EndPoint As CPoint
        Dim apoint As CPoint
        Dim apart As CPart

        ' Same vertex pass as in DistanceToPolyLine, covering all parts of the polygon.
        found = False
        For Each apart In aPolygon
            counter = 0
            For Each apoint In apart
                counter = counter + 1

                If counter = 1 Then
                    If Not found Then

                        distance = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                        found = True
                    Else
                        hyp = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                        If hyp < distance Then distance = hyp
                    End If
                Else
                    hyp = Sqrt((Xcoord - apoint.X) ^ 2 + (Ycoord - apoint.Y) ^ 2)
                    If hyp < distance Then distance = hyp
                End If
            Next apoint
        Next apart

        For I = 1 To aPolygon.Count
            apart = aPolygon.Item(I)
            counter = apart.Count
            For K = 1 To counter

                ' Taking item counter-1 as the neighbour of item 1, and item 2 as the neighbour of
                ' the last item, treats each part as a ring whose last point repeats its first.
                If K = 1 Then
                    StartPoint = apart.Item(1)
                    EndPoint = apart.Item(2)
                    tmppoint = apart.Item(counter - 1)
                ElseIf K = counter Then
                    StartPoint = apart.Item(counter)
                    EndPoint = apart.Item(counter - 1)
                    tmppoint = apart.Item(2)
                Else
                    StartPoint = apart.Item(K)
                    EndPoint = apart.Item(K - 1)
                    tmppoint = apart.Item(K + 1)
                End If

                magx = EndPoint.X - StartPoint.X
                magy = EndPoint.Y - StartPoint.Y
                mag = Sqrt(magx ^ 2 + magy ^ 2)
                dotproduct = (magx * (Xcoord - StartPoint.X) + magy * (Ycoord - StartPoint.Y)) / mag

                If dotproduct > 0 Then
                    projx = dotproduct * 1 / mag * magx
                    projy = dotproduct * 1 / mag * magy
                    If Sqrt(projx ^ 2 + projy ^ 2) < mag Then
                        hyp = Sqrt((Xcoord - StartPoint.X - projx) ^ 2 + (Ycoord - StartPoint.Y - projy) ^ 2)
                        If hyp < distance Then distance = hyp
                    End If
                End If

                ' This second test always runs here, against the neighbour after StartPoint, using
                ' the same projection rule as the first.
                magx = tmppoint.X - StartPoint.X
                magy = tmppoint.Y - StartPoint.Y
                mag = Sqrt(magx ^ 2 + magy ^ 2)
                dotproduct = (magx * (Xcoord - StartPoint.X) + magy * (Ycoord - StartPoint.Y)) / mag

                If dotproduct > 0 Then
                    projx = dotproduct * 1 / mag * magx
                    projy = dotproduct * 1 / mag * magy
                    If Sqrt(projx ^ 2 + projy ^ 2) < mag Then
                        hyp = Sqrt((Xcoord - StartPoint.X - projx) ^ 2 + (Ycoord - StartPoint.Y - projy) ^ 2)
                        If hyp < distance Then distance = hyp
                    End If
                End If
            Next K
        Next I
        DistanceToPolygon = distance
    End Function
    ''' <summary>
    ''' The coordinates need no setup because Double fields start at 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
