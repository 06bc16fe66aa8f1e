' Stand-in for the MetaDraw ActiveX vector-drawing control (AxMetaDrawLib.AxMetaDraw), which is
' COM and not to be had here: a plain Windows Forms control with the members this program calls.
' It keeps the objects added to it and paints them; SavePicture writes PNG data, not a metafile.
Namespace Global.MetaDrawLib
    Public Enum C_MousePointer
        mdNorth = 0
        mdHand = 1
        mdZoom = 2
    End Enum

    Public Enum C_EditMode
        mdSelect = 0
    End Enum

    Public Enum C_ObjMove
        mdObjCenter = 0
    End Enum
End Namespace

Namespace Global.AxMetaDrawLib
    ''' <summary>
    ''' Coordinates are twips in the picture. A picture point u is painted at pixel
    ''' (u * PicXSize / PicWidth - PicXOfs) / twips-per-pixel, likewise for y; while the sizes are
    ''' unset the picture is shown at its own size.
    ''' </summary>
    Public Class AxMetaDraw
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Private Class DrawObject
            Public Kind As Integer
            Public X1, Y1, X2, Y2 As Double
            Public Points() As Integer
            Public Text As String
            Public LineColor, FillColor, TextColor As Color
            Public LineWidth As Single
            Public ReadOnly Tags As New System.Collections.Generic.Dictionary(Of String, Object)
        End Class

        Private ReadOnly Objects As New System.Collections.Generic.List(Of DrawObject)
        Private NextLineColor As Color = Color.Black
        Private NextFillColor As Color = Color.Empty
        Private NextTextColor As Color = Color.Black
        Private NextLineWidth As Single
        Private RedrawOn As Boolean = True
        Private Pointer As MetaDrawLib.C_MousePointer

        ''' <summary>
        ''' AxHost, the base of Windows Forms ActiveX wrappers, restores the control's saved
        ''' properties from OcxState. Here it is a plain property that is stored and never read.
        ''' </summary>
        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property ObjMove As MetaDrawLib.C_ObjMove
        Public Property CtlEditMode As MetaDrawLib.C_EditMode
        Public Property OrigWidth As Double
        Public Property OrigHeight As Double
        Public Property PicWidth As Double
        Public Property PicHeight As Double
        Public Property PicXSize As Double
        Public Property PicYSize As Double
        Public Property PicXOfs As Double
        Public Property PicYOfs As Double
        ''' <summary>
        ''' Objects are numbered from 1 in the order added; 0 means none.
        ''' </summary>
        Public Property Current As Integer

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        ''' <summary>
        ''' Both bodies are empty here. AxHost uses BeginInit and EndInit to hold back creating the
        ''' ActiveX control until initialisation ends.
        ''' </summary>
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private Function CurrentObject() As DrawObject
            If Current < 1 Or Current > Objects.Count Then Return Nothing
            Return Objects(Current - 1)
        End Function

        ''' <summary>
        ''' Kinds: 1 line, 4 ellipse in the box, 8 polyline (points from SetParams), 10 text at
        ''' (x1, y1). The new object takes the current colours and width and becomes current.
        ''' </summary>
        Public Sub AddObject(ByVal Kind As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            Objects.Add(New DrawObject With {.Kind = Kind, .X1 = x1, .Y1 = y1, .X2 = x2, .Y2 = y2, .Points = New Integer() {},
                .LineColor = NextLineColor, .FillColor = NextFillColor, .TextColor = NextTextColor, .LineWidth = NextLineWidth})
            Current = Objects.Count
            Invalidate()
        End Sub

        ''' <summary>
        ''' Gives the current polyline its n points from the x, y pairs in pts.
        ''' </summary>
        Public Sub SetParams(ByVal Param As Integer, ByVal n As Integer, ByVal pts() As Integer, ByVal Flags As Integer)
            Dim o As DrawObject = CurrentObject()
            If o Is Nothing Then Exit Sub
            ReDim o.Points(2 * n - 1)
            System.Array.Copy(pts, o.Points, 2 * n)
            Invalidate()
        End Sub

        Public Property CtlText() As String
            Get
                If CurrentObject() Is Nothing Then Return ""
                Return CurrentObject().Text
            End Get
            Set(ByVal Value As String)
                If CurrentObject() IsNot Nothing Then CurrentObject().Text = Value
                Invalidate()
            End Set
        End Property

        Public Property ObjTags(ByVal Name As String) As Object
            Get
                Dim Value As Object = Nothing
                If CurrentObject() IsNot Nothing Then CurrentObject().Tags.TryGetValue(Name, Value)
                Return Value
            End Get
            Set(ByVal Value As Object)
                If CurrentObject() IsNot Nothing Then CurrentObject().Tags(Name) = Value
            End Set
        End Property

        ' Each colour and the width apply to the current object and to the objects added after.
        Public Property LineColor() As Color
            Get
                Return NextLineColor
            End Get
            Set(ByVal Value As Color)
                NextLineColor = Value
                If CurrentObject() IsNot Nothing Then CurrentObject().LineColor = Value
                Invalidate()
            End Set
        End Property

        Public Property FillColor() As Color
            Get
                Return NextFillColor
            End Get
            Set(ByVal Value As Color)
                NextFillColor = Value
                If CurrentObject() IsNot Nothing Then CurrentObject().FillColor = Value
                Invalidate()
            End Set
        End Property

        Public Property TextColor() As Color
            Get
                Return NextTextColor
            End Get
            Set(ByVal Value As Color)
                NextTextColor = Value
                If CurrentObject() IsNot Nothing Then CurrentObject().TextColor = Value
                Invalidate()
            End Set
        End Property

        Public Property LineWidth() As Single
            Get
                Return NextLineWidth
            End Get
            Set(ByVal Value As Single)
                NextLineWidth = Value
                If CurrentObject() IsNot Nothing Then CurrentObject().LineWidth = Value
                Invalidate()
            End Set
        End Property

        Public Property MousePointer() As MetaDrawLib.C_MousePointer
            Get
                Return Pointer
            End Get
            Set(ByVal Value As MetaDrawLib.C_MousePointer)
                Pointer = Value
                Select Case Value
                    Case MetaDrawLib.C_MousePointer.mdHand
                        Cursor = System.Windows.Forms.Cursors.Hand
                    Case MetaDrawLib.C_MousePointer.mdZoom
                        Cursor = System.Windows.Forms.Cursors.Cross
                    Case Else
                        Cursor = System.Windows.Forms.Cursors.Default
                End Select
            End Set
        End Property

        ''' <summary>
        ''' False holds painting until it is set True again.
        ''' </summary>
        Public Property Redraw() As Boolean
            Get
                Return RedrawOn
            End Get
            Set(ByVal Value As Boolean)
                RedrawOn = Value
                If Value Then Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The current object's box in picture twips.
        ''' </summary>
        Public Sub GetBounds(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByVal Flags As Integer)
            Dim o As DrawObject = CurrentObject()
            If o Is Nothing Then Exit Sub
            If o.Kind = 8 And o.Points.Length > 1 Then
                x1 = Double.MaxValue : y1 = Double.MaxValue : x2 = Double.MinValue : y2 = Double.MinValue
                For k As Integer = 0 To o.Points.Length - 2 Step 2
                    x1 = Math.Min(x1, o.Points(k)) : x2 = Math.Max(x2, o.Points(k))
                    y1 = Math.Min(y1, o.Points(k + 1)) : y2 = Math.Max(y2, o.Points(k + 1))
                Next
            Else
                x1 = Math.Min(o.X1, o.X2) : x2 = Math.Max(o.X1, o.X2)
                y1 = Math.Min(o.Y1, o.Y2) : y2 = Math.Max(o.Y1, o.Y2)
            End If
        End Sub

        Public Sub Clear()
            Objects.Clear()
            Current = 0
            Invalidate()
        End Sub

        ''' <summary>
        ''' Draws every object with pixel = u * scale - offset on each axis.
        ''' </summary>
        Private Sub PaintObjects(ByVal g As Graphics, ByVal sx As Double, ByVal sy As Double, ByVal ox As Double, ByVal oy As Double)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each o As DrawObject In Objects
                Dim a As New PointF(CSng(o.X1 * sx - ox), CSng(o.Y1 * sy - oy))
                Dim b As New PointF(CSng(o.X2 * sx - ox), CSng(o.Y2 * sy - oy))
                Using pen As New Pen(o.LineColor, Math.Max(1, o.LineWidth))
                    Select Case o.Kind
                        Case 1
                            g.DrawLine(pen, a, b)
                        Case 4
                            Dim box As New RectangleF(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Abs(b.X - a.X), Math.Abs(b.Y - a.Y))
                            If o.FillColor <> Color.Empty Then
                                Using brush As New SolidBrush(o.FillColor)
                                    g.FillEllipse(brush, box)
                                End Using
                            End If
                            g.DrawEllipse(pen, box)
                        Case 8
                            If o.Points.Length >= 4 Then
                                Dim line(o.Points.Length \ 2 - 1) As PointF
                                For k As Integer = 0 To line.Length - 1
                                    line(k) = New PointF(CSng(o.Points(2 * k) * sx - ox), CSng(o.Points(2 * k + 1) * sy - oy))
                                Next
                                g.DrawLines(pen, line)
                            End If
                        Case 10
                            Using brush As New SolidBrush(o.TextColor)
                                g.DrawString(o.Text, Font, brush, a)
                            End Using
                    End Select
                End Using
            Next
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            If Not RedrawOn Then Exit Sub
            Dim tx As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX()
            Dim ty As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelY()
            Dim sx As Double = 1 / tx
            Dim sy As Double = 1 / ty
            If PicWidth <> 0 And PicXSize <> 0 Then sx = PicXSize / PicWidth / tx
            If PicHeight <> 0 And PicYSize <> 0 Then sy = PicYSize / PicHeight / ty
            PaintObjects(e.Graphics, sx, sy, PicXOfs / tx, PicYOfs / ty)
        End Sub

        ''' <summary>
        ''' The drawing as painted at the picture's full size, unscrolled.
        ''' </summary>
        Private Function PictureImage() As Bitmap
            Dim tx As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX()
            Dim ty As Double = Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelY()
            Dim w As Integer = If(PicWidth > 0, CInt(PicWidth / tx), Width)
            Dim h As Integer = If(PicHeight > 0, CInt(PicHeight / ty), Height)
            Dim image As New Bitmap(Math.Max(1, w), Math.Max(1, h))
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(BackColor)
                PaintObjects(g, 1 / tx, 1 / ty, 0, 0)
            End Using
            Return image
        End Function

        Public Sub SavePicture(ByVal FileName As String, ByVal Flags As Integer)
            Using image As Bitmap = PictureImage()
                image.Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End Sub

        Public Function CopyToClipboard(ByVal Flags As Integer, ByRef Data As Object) As Short
            System.Windows.Forms.Clipboard.SetImage(PictureImage())
            Return 0
        End Function
    End Class
End Namespace
