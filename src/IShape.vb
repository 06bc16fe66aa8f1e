Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Read_ShapeFile casts each shape object to this interface to test IsNull before reading its
''' geometry.
''' </summary>
Friend Interface _IShape
    ReadOnly Property IsNull() As Boolean
    ''' <summary>
    ''' Write-only, so a caller can set the null state through the interface but must read it back
    ''' through IsNull.
    ''' </summary>
    WriteOnly Property MakeNull() As Boolean
    ''' <summary>
    ''' Under Option Strict Off, aShape is an Object, so any member used on it binds late at run
    ''' time.
    ''' </summary>
    Function Distance(ByRef aShape As Object) As Double
    ''' <summary>
    ''' Top, Bottom, Left_Renamed and Right_Renamed are four read-only Double values, and the
    ''' interface gives no setter for any of them.
    ''' </summary>
    ReadOnly Property Top() As Double
    ReadOnly Property Bottom() As Double
    ReadOnly Property Left_Renamed() As Double
    ReadOnly Property Right_Renamed() As Double

End Interface
''' <summary>
''' Every member below has an empty body, so each Get returns its type's default (0.0 or False),
''' Distance returns 0.0, and setting MakeNull changes nothing.
''' </summary>
Friend Class IShape
    Implements _IShape

    ReadOnly Property Top() As Double Implements _IShape.Top
        Get
        End Get
    End Property

    ReadOnly Property Bottom() As Double Implements _IShape.Bottom
        Get
        End Get
    End Property

    ReadOnly Property Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
        End Get
    End Property

    ReadOnly Property Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
        End Get
    End Property

    ReadOnly Property IsNull() As Boolean Implements _IShape.IsNull
        Get
        End Get
    End Property

    WriteOnly Property MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Function Distance(ByRef aShape As Object) As Double Implements _IShape.Distance

    End Function

    ''' <summary>
    ''' Each code is vbObjectError (&amp;H80040000) plus an offset. For example, NoSuchRecord is
    ''' vbObjectError + &amp;H204.
    ''' </summary>
    Enum ERRORCODES
        ''' <summary>
        ''' The offsets rise in hex, so InvalidShapeFile at &amp;H80040207 is vbObjectError +
        ''' &amp;H207, which is 519 above it.
        ''' </summary>
        NoSuchRecord = &H80040204
        RecordsNotMatch = &H80040205
        OffsetPastEOF = &H80040206
        InvalidShapeFile = &H80040207
        WrongShapeType = &H80040209
        TypeNotSupported = &H8004020B
        FileDoesNotExist = &H8004020C
        ArgNotOptional = &H8004020D
        ShapeNotMatch = &H8004020E
        InvalidObject = &H8004020F
        CollectionERROR = &H80040210
        InvalidShapeType = &H80040211
        NullShape = &H80040212
    End Enum

End Class
