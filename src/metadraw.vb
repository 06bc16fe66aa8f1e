' Turns the shared point buffer pts into one tagged line object on the drawing control of frmOrtho
' or frmInteractive. Callers fill pts with md_count integers that are read as coordinate pairs,
' then call one of the two subs. Each sub copies the current global tags and colour onto the new
' object and resets md_count, so the next shape starts again at pts(0).
Option Strict Off
Option Explicit On
Module MetaDraw
	''' <summary>
	''' Holds coordinates as consecutive pairs, so md_count integers make md_count / 2 points.
	''' </summary>
	Public pts(100000) As Integer
    Public md_count As Integer
	Public lineW As Single
	Public md_offset As Object
	Public vecred As Object
	Public md_zoom As Object
	Public md_radius As Object
    Public Sub add_object_con(ByRef farge As Object)

        If md_count = 0 Then Exit Sub
        ' Only shapes with more than one point are added: md_count 4 gives 2 points and is drawn,
        ' while md_count 2 is dropped. The counter is reset either way.
        If md_count / 2 > 1 Then
            frmOrtho.MDraw.AddObject(8, 0, 0, 0, 0)
            frmOrtho.MDraw.ObjTags("Type") = PlateObject
            frmOrtho.MDraw.ObjTags("Name") = filename
            frmOrtho.MDraw.ObjTags("Info") = locatefound
            frmOrtho.MDraw.ObjTags("FPos") = FeaturePos
            ' The PLT tag is set here but not by add_object_int.
            frmOrtho.MDraw.ObjTags("PLT") = PlateType
            frmOrtho.MDraw.SetParams(0, md_count / 2, pts, 0)
            frmOrtho.MDraw.LineWidth = DrawLineWidth
            frmOrtho.MDraw.LineColor = System.Drawing.ColorTranslator.FromOle(CInt(farge))
        End If
        md_count = 0
	End Sub
	''' <summary>
	''' Same as add_object_con but targets frmInteractive and sets no PLT tag.
	''' </summary>
	Public Sub add_object_int(ByRef farge As Object)

        If md_count = 0 Then Exit Sub

        If md_count / 2 > 1 Then
            frmInteractive.MDraw.AddObject(8, 0, 0, 0, 0)
            frmInteractive.MDraw.ObjTags("Type") = PlateObject
            frmInteractive.MDraw.ObjTags("Name") = filename
            frmInteractive.MDraw.ObjTags("Info") = locatefound
            frmInteractive.MDraw.ObjTags("FPos") = FeaturePos
            frmInteractive.MDraw.SetParams(0, md_count / 2, pts, 0)
            frmInteractive.MDraw.LineWidth = DrawLineWidth
            frmInteractive.MDraw.LineColor = System.Drawing.ColorTranslator.FromOle(CInt(farge))
        End If
        md_count = 0

    End Sub
End Module
