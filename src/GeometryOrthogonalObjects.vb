' Keeps axis-aligned bounding boxes for shapes. CPolygon and CPolyLine each hold an ordered
' Collection of CPart objects. Each one keeps a CRect extent that Add widens to enclose every part
' appended. CRect stores a box as two CPoint corners. All three classes report their bounds and a
' null flag through _IShape, so callers that need bounds must hold an _IShape reference, because
' those members are Private.
Option Strict Off
Option Explicit On
Friend Class CPolygon
    Implements _IShape
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Bounding box of the parts, in the same Left/Right/Top/Bottom terms that _IShape reports. Add
    ''' keeps it current, and the Friend setters below can overwrite it.
    ''' </summary>
    Private Extent As CRect
    ''' <summary>
    ''' Parts in insertion order. This is a VB Collection, so Item and Remove use 1-based positions.
    ''' </summary>
    Private POLYG As Collection
    ''' <summary>
    ''' Value reported by _IShape.IsNull. It is set through SetNull or _IShape.MakeNull and is not
    ''' tied to whether the collection is empty.
    ''' </summary>
    Private NullShape As Boolean

    Public ReadOnly Property Count() As Integer
        Get
            Count = POLYG.Count
        End Get
    End Property

    ''' <summary>
    ''' The index is 1-based, as in the underlying Collection. An out-of-range index raises from the
    ''' Collection instead of returning Nothing.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As CPart
        Item = CType(POLYG.Item(index), CPart)
    End Function

    ''' <summary>
    ''' Returns the Collection's own enumerator, so For Each visits the parts in the order they were
    ''' added.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = POLYG.GetEnumerator
    End Function


    ''' <summary>
    ''' Widens Extent to take in the new part, then appends the part. The first part sets all four
    ''' sides outright, replacing the zero box from MakeEmpty. Later parts only push sides outward,
    ''' with Bottom taken as a minimum and Top as a maximum. Example: a first part with L=0, R=10,
    ''' B=0, T=5, followed by L=-2, R=4, B=1, T=8, gives L=-2, R=10, B=0, T=8.
    ''' </summary>
    Public Sub Add(ByVal aPart As CPart)

        ' TypeName of Nothing is "Nothing", so a null argument also fails this check. Err.Raise
        ' leaves the Sub before the part is appended.
        If TypeName(aPart) = "CPart" Then
            ' The test uses Count, not a flag, so a collection emptied by Remove takes its extent
            ' afresh from the next part added.
            If POLYG.Count = 0 Then
                Extent.Left_Renamed = aPart.Left_Renamed
                Extent.Right_Renamed = aPart.Right_Renamed
                Extent.Bottom = aPart.Bottom
                Extent.Top = aPart.Top
            Else
                If aPart.Left_Renamed < Extent.Left_Renamed Then Extent.Left_Renamed = aPart.Left_Renamed
                If aPart.Right_Renamed > Extent.Right_Renamed Then Extent.Right_Renamed = aPart.Right_Renamed
                If aPart.Bottom < Extent.Bottom Then Extent.Bottom = aPart.Bottom
                If aPart.Top > Extent.Top Then Extent.Top = aPart.Top
            End If
        Else
            Err.Raise(IShape.ERRORCODES.InvalidObject, "CPolygon::Add", "CPolygon Add can only accept objects of type CPart")
        End If

        POLYG.Add(aPart)

    End Sub

    ''' <summary>
    ''' Only drops the part. Extent is not recomputed, so it keeps the sides set by earlier parts
    ''' until an Add on an emptied collection replaces them.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        POLYG.Remove(index)
    End Sub

    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED")
        _IShape_Distance = 0
    End Function
    ''' <summary>
    ''' Sets the same flag as _IShape.MakeNull, for callers in the assembly that hold a CPolygon
    ''' rather than an _IShape.
    ''' </summary>
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    ''' <summary>
    ''' These four Friend setters each overwrite one side of Extent. If parts already exist, the
    ''' next Add compares against the new values. On an empty collection, the next Add replaces
    ''' them.
    ''' </summary>
    Friend WriteOnly Property Left_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Left_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Right_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Right_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Top() As Double
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Friend WriteOnly Property Bottom() As Double
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property

    ''' <summary>
    ''' Each _IShape getter returns the matching side of Extent, including any value written by the
    ''' Friend setters.
    ''' </summary>
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = Extent.Bottom
        End Get
    End Property

    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property

    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = Extent.Left_Renamed
        End Get
    End Property

    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = Extent.Right_Renamed
        End Get
    End Property

    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = Extent.Top
        End Get
    End Property
    ''' <summary>
    ''' Extent must exist before any Add, because Add writes into it. MakeEmpty starts it at all
    ''' zeros, so an empty shape reports a zero box.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Extent = New CRect
        Extent.MakeEmpty()
        POLYG = New Collection
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Extent = Nothing
        POLYG = Nothing
    End Sub
    ''' <summary>
    ''' Releases the extent and collection references. This is the only caller of
    ''' Class_Terminate_Renamed.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
''' <summary>
''' Follows the same storage and extent rules as CPolygon. Only the collection field name and the
''' error source and message differ.
''' </summary>
Friend Class CPolyLine
    Implements _IShape
    Implements System.Collections.IEnumerable
    Private Extent As CRect
    Private POLYL As Collection
    Private NullShape As Boolean

    Public ReadOnly Property Count() As Integer
        Get
            Count = POLYL.Count
        End Get
    End Property

    Public Function Item(ByVal index As Integer) As CPart
        Item = CType(POLYL.Item(index), CPart)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = POLYL.GetEnumerator
    End Function


    ''' <summary>
    ''' Works the same way as CPolygon.Add: the first part copies its box, later parts widen it, and
    ''' a non-CPart raises before anything is appended.
    ''' </summary>
    Public Sub Add(ByVal aPart As CPart)

        If TypeName(aPart) = "CPart" Then
            If POLYL.Count = 0 Then
                Extent.Left_Renamed = aPart.Left_Renamed
                Extent.Right_Renamed = aPart.Right_Renamed
                Extent.Bottom = aPart.Bottom
                Extent.Top = aPart.Top
            Else
                If aPart.Left_Renamed < Extent.Left_Renamed Then Extent.Left_Renamed = aPart.Left_Renamed
                If aPart.Right_Renamed > Extent.Right_Renamed Then Extent.Right_Renamed = aPart.Right_Renamed
                If aPart.Bottom < Extent.Bottom Then Extent.Bottom = aPart.Bottom
                If aPart.Top > Extent.Top Then Extent.Top = aPart.Top
            End If
        Else
            ' The part is appended only when this branch is not taken, so the collection and
            ' Extent stay unchanged on a bad argument.
            Err.Raise(IShape.ERRORCODES.InvalidObject, "CPolyLine::Add", "CPolyLine Add can only accept objects of type CPart")
        End If

        POLYL.Add(aPart)

    End Sub

    Public Sub Remove(ByVal index As Integer)
        POLYL.Remove(index)
    End Sub

    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED")
        _IShape_Distance = 0
    End Function
    ''' <summary>
    ''' Sets the same flag as _IShape.MakeNull, for callers holding a CPolyLine directly.
    ''' </summary>
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    ''' <summary>
    ''' Overwrites one side of Extent. A later Add either widens from this value or, on an empty
    ''' collection, replaces it.
    ''' </summary>
    Friend WriteOnly Property Left_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Left_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Right_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Right_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Top() As Double
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Friend WriteOnly Property Bottom() As Double
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property

    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = Extent.Bottom
        End Get
    End Property

    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property

    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = Extent.Left_Renamed
        End Get
    End Property

    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = Extent.Right_Renamed
        End Get
    End Property

    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = Extent.Top
        End Get
    End Property
    ''' <summary>
    ''' NullShape is not assigned here. A Boolean field already starts False, so IsNull begins
    ''' False, as in CPolygon.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Extent = New CRect
        Extent.MakeEmpty()
        POLYL = New Collection
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Extent = Nothing
        POLYL = Nothing
    End Sub
    ''' <summary>
    ''' Releases the extent and collection references through Class_Terminate_Renamed.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
''' <summary>
''' Stores an axis-aligned box as two corners. POINT1 carries Left (X) and Top (Y), and POINT2
''' carries Right (X) and Bottom (Y). No member orders or checks the sides, so callers decide
''' whether Top lies above Bottom.
''' </summary>
Friend Class CRect
    Implements _IShape
    Private POINT1 As CPoint
    Private POINT2 As CPoint
    Private NullShape As Boolean
    ''' <summary>
    ''' Top and Left_Renamed read and write POINT1, while Bottom and Right_Renamed use POINT2. The
    ''' same mapping backs the _IShape getters further down.
    ''' </summary>
    Public Property Top() As Double
        Get
            Top = POINT1.Y
        End Get
        Set(ByVal Value As Double)
            POINT1.Y = Value
        End Set
    End Property
    Public Property Left_Renamed() As Double
        Get
            Left_Renamed = POINT1.X
        End Get
        Set(ByVal Value As Double)
            POINT1.X = Value
        End Set
    End Property
    Public Property Bottom() As Double
        Get
            Bottom = POINT2.Y
        End Get
        Set(ByVal Value As Double)
            POINT2.Y = Value
        End Set
    End Property
    Public Property Right_Renamed() As Double
        Get
            Right_Renamed = POINT2.X
        End Get
        Set(ByVal Value As Double)
            POINT2.X = Value
        End Set
    End Property
    ''' <summary>
    ''' Zeros both corners. CPolygon and CPolyLine call this so their extent reads as a zero box
    ''' before the first part arrives.
    ''' </summary>
    Public Sub MakeEmpty()
        POINT1.X = 0
        POINT1.Y = 0
        POINT2.X = 0
        POINT2.Y = 0
    End Sub
    ''' <summary>
    ''' Copies coordinates, not the CPoint objects, so later changes to the arguments do not move
    ''' the box. sizePoint is used as the far corner as given. For example, origin (1,2) with
    ''' sizePoint (4,6) yields Left=1, Top=2, Right=4, Bottom=6, with nothing added to the origin.
    ''' </summary>
    Public Sub Make(ByVal originPoint As CPoint, ByVal sizePoint As CPoint)
        POINT1.X = originPoint.X
        POINT1.Y = originPoint.Y
        POINT2.X = sizePoint.X
        POINT2.Y = sizePoint.Y
    End Sub
    ''' <summary>
    ''' (x1,y1) becomes Left/Top and (x2,y2) becomes Right/Bottom, the same corner layout as Make.
    ''' </summary>
    Public Sub MakeXY(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        POINT1.X = x1
        POINT1.Y = y1
        POINT2.X = x2
        POINT2.Y = y2
    End Sub
    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED")
        _IShape_Distance = 0
    End Function
    ''' <summary>
    ''' Sets the flag that _IShape.IsNull returns, the same one _IShape.MakeNull sets.
    ''' </summary>
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    ''' <summary>
    ''' These _IShape getters read the corner fields directly. They return the same values as the
    ''' public Bottom, Left_Renamed, Right_Renamed and Top properties.
    ''' </summary>
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = POINT2.Y
        End Get
    End Property

    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property

    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = POINT1.X
        End Get
    End Property

    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = POINT2.X
        End Get
    End Property

    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = POINT1.Y
        End Get
    End Property
    ''' <summary>
    ''' Both corners must be created here, because every property and Make method dereferences them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        POINT1 = New CPoint
        POINT2 = New CPoint
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        POINT1 = Nothing
        POINT2 = Nothing
    End Sub
    ''' <summary>
    ''' Drops both corner references through Class_Terminate_Renamed.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
