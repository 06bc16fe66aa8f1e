' Reads and writes a shapefile pair, the .shp main file and the .shx index, through numbered
' binary file I/O. SetFileSpec must run first: it opens or creates both files, reads or writes
' their 100-byte headers, and sets the shapeType, RecordCount and Extent that every other member
' relies on. Item reads record n by fetching its 8-byte index entry (FindOffset), jumping to the
' record header in the .shp (GetRecordHeader) and then reading the body field by field. Add
' appends one record to the end of both files through the matching Put routine, rewrites both
' FileLength fields and widens the header bounding box through PutExtent. Header integers and
' record headers are big-endian on disk and pass through Swap_32, while shape types, counts and
' coordinates are read and written without swapping. Offsets and lengths are kept in 16-bit words,
' so byte values are halved on the way in and doubled on the way out.
Imports System.Math
Friend Class CShapeFile

    'Stores the shape Type for the object
    Private shapeType As Integer

    ''' <summary>
    ''' Byte sizes of the fixed parts: the 100-byte main header both files start with and the 8-byte
    ''' index entry, so FindOffset finds entry n at byte 100 + 8 * (n - 1) + 1.
    ''' </summary>
    Private Enum FILESIZES
        MainHeaderSize = 100
        IndexRecSize = 8
        shpRecSize = 8
    End Enum

    ''' <summary>
    ''' One-based byte positions of the header fields, because FileGet and FilePut count positions
    ''' from 1; each is the field's zero-based offset plus one, so FileLength, the seventh 4-byte
    ''' integer, sits at 24 + 1 = 25 and Xmin, the first double, at 36 + 1 = 37. The Put routines
    ''' use them to patch single fields in place after appending.
    ''' </summary>
    Private Enum HEADEROFFSETS
        FileCode = 1 ' TMainHeader = 100 Byte
        u1 = 5
        u2 = 9
        u3 = 13
        u4 = 17
        u5 = 21
        FileLength = 25
        version = 29
        ShpType = 33
        Xmin = 37
        Ymin = 45
        Xmax = 53
        Ymax = 61
        zmin = 69
        zmax = 77
        mmin = 85
        mmax = 93
    End Enum


    ''' <summary>
    ''' Mirrors the header field by field in the order of HEADEROFFSETS: nine 4-byte Integers and
    ''' then eight 8-byte Doubles, 36 + 64 = 100 bytes, so one FileGet or FilePut moves the whole
    ''' header. FileCode, u1 to u5 and FileLength are big-endian on disk and are swapped after
    ''' reading or before writing; version, shapeType and the doubles are not.
    ''' </summary>
    Private Structure T_MainFileHeader
        Public FileCode As Integer
        Public u1, u2, u3, u4, u5 As Integer
        Public FileLength As Integer
        Public version As Integer
        Public shapeType As Integer
        Public BndBoxXmin As Double
        Public BndBoxYmin As Double
        Public BndBoxXmax As Double
        Public BndBoxYmax As Double
        Public BndBoxZmin As Double
        Public BndBoxZmax As Double
        Public BndboxMmin As Double
        Public BndBoxMmax As Double
    End Structure

    ''' <summary>
    ''' After an OPENIT these hold the headers with their big-endian fields already swapped into
    ''' usable values; after a CREATEIT they hold the disk-order values PutMainHeaders wrote.
    ''' </summary>
    Private ShpMainFileHeader As T_MainFileHeader
    Private ShxMainFileHeader As T_MainFileHeader


    ''' <summary>
    ''' The 8-byte header in front of each .shp record: record number and content length, both
    ''' big-endian; the content length is in 16-bit words and excludes these 8 bytes.
    ''' </summary>
    Private Structure T_ShpRecordHeader
        Public RecordNumber As Integer
        Public ContentLength As Integer
    End Structure
    ''' <summary>
    ''' Filled by GetRecordHeader with the last record header read; the Read functions compare its
    ''' RecordNumber with the requested index.
    ''' </summary>
    Private ShpRecordHeader As T_ShpRecordHeader

    ''' <summary>
    ''' One 8-byte .shx entry: where the record starts in the .shp and its content length, both
    ''' big-endian and both in 16-bit words.
    ''' </summary>
    Private Structure T_ShxRecordHeader
        Public offset As Integer
        Public ContentLength As Integer
    End Structure
    ''' <summary>
    ''' Filled by FindOffset; the Read functions turn its offset into a byte position by doubling it
    ''' and adding one.
    ''' </summary>
    Private ShxRecordHeader As T_ShxRecordHeader

    Private Structure FourByteType
        Public b1 As Byte
        Public b2 As Byte
        Public b3 As Byte
        Public b4 As Byte
    End Structure

    Private Structure LongType
        Public l As Integer
    End Structure


    'encapsulates the fileIO
    Private CFileName_Renamed As CFileName

    ' file handles
    Private ShxFileHandle, ShpFileHandle As Integer

    ' keeps track of the record numbers
    Private RecordCount As Integer

    ' flags keep track of file activity
    Private ShpIsOpen, ShxIsOpen As Boolean

    ''' <summary>
    ''' File bounding box, with Left and Right as Xmin and Xmax and Bottom and Top as Ymin and Ymax.
    ''' It is loaded from the .shp header on open, zeroed on create and widened by PutExtent as
    ''' shapes are added; Class_Initialize_Renamed creates it before SetFileSpec writes to it.
    ''' </summary>
    Private Extent As CRect

    ''' <summary>
    ''' The four bound properties only read Extent, so they show the stored header box after open
    ''' and the running bounds after adds.
    ''' </summary>
    Public ReadOnly Property Left_Renamed() As Double
        Get
            Left_Renamed = Extent.Left_Renamed
        End Get
    End Property

    Public ReadOnly Property Right_Renamed() As Double
        Get
            Right_Renamed = Extent.Right_Renamed
        End Get
    End Property

    Public ReadOnly Property Top() As Double
        Get
            Top = Extent.Top
        End Get
    End Property
    Public ReadOnly Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
    End Property

    ''' <summary>
    ''' Number of records: on open it is derived from the .shx FileLength, on create it starts at
    ''' zero, and every Put routine raises it by one, null records included.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = RecordCount
        End Get
    End Property


    ''' <summary>
    ''' Shape type codes as stored in the headers and at the start of each record. Item and Add
    ''' handle only typePoint, typePolyLine, typePolygon and typeMultiPoint; typeNullShape marks an
    ''' empty record and, as the default of SetFileSpec's last argument, a missing type.
    ''' </summary>
    Enum SHAPEFILETYPE
        typeNullShape = 0
        typePoint = 1
        typePolyLine = 3
        typePolygon = 5
        typeMultiPoint = 8

        typePointZ = 11
        typePolyLineZ = 13
        typePolygonZ = 15
        typeMultiPointZ = 18

        typePointM = 21
        typePolyLineM = 23
        typePolygonM = 25
        typeMultiPointM = 28

        typeMultiPatch = 31
    End Enum


    ''' <summary>
    ''' The type from the .shp header on open, or the one given on create; Add and the Read
    ''' functions hold every non-null record to it.
    ''' </summary>
    Public ReadOnly Property FileType() As SHAPEFILETYPE
        Get
            FileType = shapeType
        End Get
    End Property

    ''' <summary>
    ''' Reads record index, counted from 1, by dispatching on the file's shapeType to the matching
    ''' Read function. That function returns a null-flagged shape for a type-0 record and raises an
    ''' error for an index past the last entry or a mismatched record. For any other file type no
    ''' branch assigns the result, so the call yields Nothing.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As Object
        Select Case shapeType
            Case SHAPEFILETYPE.typePoint
                Item = ReadPoint(index)
            Case SHAPEFILETYPE.typePolygon
                Item = ReadPolygon(index)
            Case SHAPEFILETYPE.typePolyLine
                Item = ReadPolyLine(index)
            Case SHAPEFILETYPE.typeMultiPoint
                Item = ReadMultiPoint(index)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' The value FileCode must hold in both headers once swapped; SetFileSpec rejects a file whose
    ''' code differs, and PutMainHeaders writes it.
    ''' </summary>
    Private Const shpFileCode As Short = 9994

    ''' <summary>
    ''' OPENIT requires both files to exist and reads their headers; CREATEIT deletes any existing
    ''' .shp and .shx and writes fresh headers.
    ''' </summary>
    Enum OPENCREATE
        OPENIT = 0
        CREATEIT = 1
    End Enum

    ''' <summary>
    ''' Binds the object to the .shp and .shx that share FileSpec's base name and opens both for
    ''' binary read/write. It then either validates the existing headers (OPENIT) or starts new
    ''' files (CREATEIT). The handles, shapeType, RecordCount and Extent it sets are used by every
    ''' other public member, so it must run before Item or Add.
    ''' </summary>
    Public Sub SetFileSpec(ByRef FileSpec As CFileName, ByRef status As OPENCREATE, Optional ByRef aShapeType As SHAPEFILETYPE = SHAPEFILETYPE.typeNullShape)

        Dim ShxExists As Boolean = False
        Dim ShpExists As Boolean = False


        ShxExists = False

        ' kill shp
        CFileName_Renamed = New CFileName
        CFileName_Renamed.SetExtension = "shp"
        CFileName_Renamed.SetFileSpec = FileSpec.GetFileSpec

        ' This first check tests the .shp path, and its result is kept in ShxExists; Dir returns
        ' just the file name when the file exists, so it is compared case-insensitively with base
        ' name plus extension.
        If UCase(Dir(CFileName_Renamed.GetFileSpec)) = (UCase(CFileName_Renamed.GetBaseName & "." & CFileName_Renamed.GetExtension)) Then
            ShxExists = True
        End If

        ' With OPENIT a missing file raises before any handle is opened; with CREATEIT an existing
        ' file is deleted, so the FileOpen below starts from an empty file.
        If Not ShxExists And (status = OPENCREATE.OPENIT) Then
            Err.Raise(IShape.ERRORCODES.FileDoesNotExist, "C_ShapeFile::SetFileSpec", "The specified file " & CFileName_Renamed.GetFileSpec & " does not exist.")
        ElseIf ShxExists And (status = OPENCREATE.CREATEIT) Then
            ' delete the existing file
            Kill(CFileName_Renamed.GetFileSpec)
        End If

        ' kill shx
        CFileName_Renamed.SetExtension = "shx"

        ' The same test for the .shx path, with its result kept in ShpExists.
        If UCase(Dir(CFileName_Renamed.GetFileSpec)) = (UCase(CFileName_Renamed.GetBaseName & "." & CFileName_Renamed.GetExtension)) Then
            ShpExists = True
        End If

        If Not ShpExists And (status = OPENCREATE.OPENIT) Then
            Err.Raise(IShape.ERRORCODES.FileDoesNotExist, "C_ShapeFile::SetFileSpec", "The specified file " & CFileName_Renamed.GetFileSpec & " does not exist.")
        ElseIf ShpExists And (status = OPENCREATE.CREATEIT) Then
            ' delete the existing file
            Kill(CFileName_Renamed.GetFileSpec)
        End If


        ' open shx
        CFileName_Renamed.SetExtension = "shx"
        ' FreeFile is called right before each FileOpen because it returns the lowest unused
        ' number, and two calls with no open in between would hand out the same number.
        ShxFileHandle = FreeFile()
        ' In Binary mode FileOpen creates a missing file, which is how CREATEIT gets its new empty
        ' files; all later positions in both files are 1-based byte numbers.
        FileOpen(ShxFileHandle, CFileName_Renamed.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite)

        ' open Shp
        ShpFileHandle = FreeFile()
        CFileName_Renamed.SetExtension = "shp"

        FileOpen(ShpFileHandle, CFileName_Renamed.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.Default)

        ' in case of open file
        If status = OPENCREATE.OPENIT Then

            ' read main shx header
            FileGet(ShxFileHandle, ShxMainFileHeader)

            ' swap bytes
            ShxMainFileHeader.FileCode = Swap_32(ShxMainFileHeader.FileCode)
            ' Only the big-endian integer fields are swapped; version and shapeType are used as
            ' read.
            ShxMainFileHeader.FileLength = Swap_32(ShxMainFileHeader.FileLength)
            ShxMainFileHeader.u1 = Swap_32(ShxMainFileHeader.u1)
            ShxMainFileHeader.u2 = Swap_32(ShxMainFileHeader.u2)
            ShxMainFileHeader.u3 = Swap_32(ShxMainFileHeader.u3)
            ShxMainFileHeader.u4 = Swap_32(ShxMainFileHeader.u4)
            ShxMainFileHeader.u5 = Swap_32(ShxMainFileHeader.u5)

            ' check filecode in case of error

            If ShxMainFileHeader.FileCode <> shpFileCode Then
                ' Both handles are closed before raising, so a rejected file is not left open.
                FileClose(ShxFileHandle, ShpFileHandle)
                Err.Raise(IShape.ERRORCODES.InvalidShapeFile, "C_ShapeFile::SetFileSpec", "The shx file has an invalid shape code in the main header.")
            End If

            ' read main shp header
            FileGet(ShpFileHandle, ShpMainFileHeader)

            ' bndboxes need not be swapped at this point

            Extent.Left_Renamed = ShpMainFileHeader.BndBoxXmin
            ' Top takes Ymax and Bottom takes Ymin, matching how PutExtent writes them back.
            Extent.Right_Renamed = ShpMainFileHeader.BndBoxXmax
            Extent.Top = ShpMainFileHeader.BndBoxYmax
            Extent.Bottom = ShpMainFileHeader.BndBoxYmin

            ' swap bytes
            ShpMainFileHeader.FileCode = Swap_32(ShpMainFileHeader.FileCode)
            ShpMainFileHeader.FileLength = Swap_32(ShpMainFileHeader.FileLength)
            ShpMainFileHeader.u1 = Swap_32(ShpMainFileHeader.u1)
            ShpMainFileHeader.u2 = Swap_32(ShpMainFileHeader.u2)
            ShpMainFileHeader.u3 = Swap_32(ShpMainFileHeader.u3)
            ShpMainFileHeader.u4 = Swap_32(ShpMainFileHeader.u4)
            ShpMainFileHeader.u5 = Swap_32(ShpMainFileHeader.u5)

            'check filecode
            If ShpMainFileHeader.FileCode <> shpFileCode Then
                ' The same cleanup as the .shx check. Past this check the record count comes from
                ' the .shx length: 50 words of header plus 4 words per 8-byte entry, so a
                ' FileLength of 66 gives (66 - 50) / 4 = 4 records.
                FileClose(ShpFileHandle, ShxFileHandle)
                Err.Raise(IShape.ERRORCODES.InvalidShapeFile, "C_ShapeFile::SetFileSpec", "The shp file has an invalid shape code in the main header.")
            End If


            ' get the number of records from the file length
            RecordCount = CInt((ShxMainFileHeader.FileLength - 50) / 4)

            ' The file type is taken from the .shp header as read, without swapping.
            shapeType = ShpMainFileHeader.shapeType
            ShpIsOpen = True
            ShxIsOpen = True

        Else ' create a new shape file

            ' check for ShapeType argument
            If aShapeType = SHAPEFILETYPE.typeNullShape Then
                ' An explicit type is required on create because it goes into both headers and
                ' every record; the default typeNullShape raises here.
                Err.Raise(IShape.ERRORCODES.ArgNotOptional, "C_ShapeFile::SetFileSpec", "The ShapeType argument is not optional when argument status is CREATEIT")
            Else
                shapeType = aShapeType
            End If

            ' write main headers
            Extent.Left_Renamed = 0
            ' The zeroed box goes into the new headers and stays there until PutExtent replaces it
            ' with the first added shape's bounds.
            Extent.Right_Renamed = 0
            Extent.Bottom = 0
            Extent.Top = 0

            ' PutMainHeaders writes at the current position, which right after FileOpen is byte 1
            ' of each new file, so both files are exactly 100 bytes long afterwards.
            PutMainHeaders()
            ' Each Put routine numbers its record RecordCount + 1, so starting at zero makes the
            ' first record number 1.
            RecordCount = 0

        End If

    End Sub


    ''' <summary>
    ''' Appends one shape to both files. The Select uses TypeName, so only objects whose class is
    ''' named CPoint, CPolyLine, CPolygon or CMultiPoint are accepted, each only when it matches the
    ''' file's shapeType. A shape flagged null is written as a type-0 record by PutNull without
    ''' touching the extent.
    ''' </summary>
    Public Sub Add(ByRef aShape As Object)

        ' Used here only for IsNull; this conversion runs before the type-name check.
        Dim TestShape As _IShape = aShape
        Select Case TypeName(aShape)
            Case "CPoint"
                If shapeType <> SHAPEFILETYPE.typePoint Then
                    Err.Raise(IShape.ERRORCODES.CollectionERROR, "CShapeFile::Add", "Cannot add type CPoint to a ShapeFile initialized as other type")
                Else
                    If TestShape.IsNull Then
                        PutNull()
                    Else
                        PutPoint(aShape)
                    End If
                End If
            Case "CPolyLine"
                If shapeType <> SHAPEFILETYPE.typePolyLine Then
                    Err.Raise(IShape.ERRORCODES.CollectionERROR, "CShapeFile::Add", "Cannot add type CPolyline to a ShapeFile initialized as other type")
                Else
                    If TestShape.IsNull Then
                        PutNull()
                    Else
                        PutPolyLine(aShape)
                    End If
                End If
            Case "CPolygon"
                If shapeType <> SHAPEFILETYPE.typePolygon Then
                    Err.Raise(IShape.ERRORCODES.CollectionERROR, "CShapeFile::Add", "Cannot add type CPolygon to a ShapeFile initialized as other type")
                Else

                    If TestShape.IsNull Then
                        PutNull()
                    Else
                        PutPolygon(aShape)
                    End If
                End If
            Case "CMultiPoint"
                If shapeType <> SHAPEFILETYPE.typeMultiPoint Then
                    Err.Raise(IShape.ERRORCODES.CollectionERROR, "CShapeFile::Add", "Cannot add type CMultiPoint to a ShapeFile initialized as other type")
                Else
                    If TestShape.IsNull Then
                        PutNull()
                    Else
                        PutMultiPoint(aShape)
                    End If
                End If
            ' Any other class name raises InvalidShapeType; TypeName of Nothing is "Nothing", so a
            ' missing shape also lands here.
            Case Else
                Err.Raise(IShape.ERRORCODES.InvalidShapeType, "CShapeFile::Add", "Invalid shape type")
        End Select
    End Sub


    ''' <summary>
    ''' Finds record index through its .shx entry, reads its .shp record header and checks the
    ''' record number, then reads shape type, X and Y, with each read continuing where the last
    ''' ended. A type-0 record yields a CPoint with SetNull; a record of any other type than the
    ''' file's raises ShapeNotMatch.
    ''' </summary>
    Private Function ReadPoint(ByVal index As Integer) As CPoint

        Dim recShapeType As Integer
        Dim X, Y As Double
        Dim rValue As CPoint
        Dim nVal As CPoint

        ' The entry's offset is in 16-bit words: doubling gives the zero-based byte position and
        ' adding one makes it 1-based, so a first record at offset 50 is read from byte 101.
        If FindOffset(index) Then
            ' the offset points to the start of our specific record
            GetRecordHeader(ShxRecordHeader.offset * 2 + 1)

            'sanity check between the 2 record headers -
            If ShpRecordHeader.RecordNumber = index Then

                ' get shape type
                FileGet(ShpFileHandle, recShapeType)

                ' check shape type agaist class's
                If recShapeType <> shapeType And recShapeType <> SHAPEFILETYPE.typeNullShape Then
                    Err.Raise(IShape.ERRORCODES.ShapeNotMatch, "CShapeFile::ReadPoint", "A shape type does not match main header type.")

                ElseIf recShapeType = SHAPEFILETYPE.typeNullShape Then

                    ' A null record ends after its shape type, so nothing more is read.
                    nVal = New CPoint
                    nVal.SetNull = True
                    rValue = nVal
                    Return rValue

                End If

                ' These reads continue from the position left after the shape type, so their order
                ' must follow the record layout: type, then X, then Y.
                FileGet(ShpFileHandle, X)
                FileGet(ShpFileHandle, Y)


                rValue = New CPoint

                rValue.X = X
                rValue.Y = Y


            Else

                ' The record number in the .shp header must equal the requested index; a mismatch
                ' means the index entry points at another record.
                Err.Raise(IShape.ERRORCODES.RecordsNotMatch, "CShapeFile::ReadPoint", "Index Record does not match main file Record")

            End If
        Else
            ' FindOffset returns False when index lies past the last .shx entry.
            Err.Raise(IShape.ERRORCODES.OffsetPastEOF, "CShapeFile::ReadPoint", "The offset read from index file is larger then the mainfile size")
        End If

        ReadPoint = rValue

    End Function

    ''' <summary>
    ''' Reads a multi-part record in stored order: record header, shape type, bounding box as Xmin,
    ''' Ymin, Xmax, Ymax, part and point counts, part start indexes, then every point as an X,Y
    ''' pair. Counts and indexes are checked before any array is sized or point read, and the points
    ''' are grouped into CPart objects by the start indexes.
    ''' </summary>
    Private Function ReadPolyLine(ByVal index As Integer) As CPolyLine

        Dim k, i As Integer
        Dim recShapeType As Integer

        Dim X, Y As Double

        Dim rValue As CPolyLine
        Dim nVal As CPolyLine

        Dim aPart As CPart
        Dim aPoint As CPoint

        If FindOffset(index) Then
            GetRecordHeader(ShxRecordHeader.offset * 2 + 1)


            If ShpRecordHeader.RecordNumber = index Then

                ' get shape type
                FileGet(ShpFileHandle, recShapeType)

                ' check shape type agaist class's
                If recShapeType <> shapeType And recShapeType <> SHAPEFILETYPE.typeNullShape Then
                    Err.Raise(IShape.ERRORCODES.ShapeNotMatch, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")

                ElseIf recShapeType = SHAPEFILETYPE.typeNullShape Then

                    nVal = New CPolyLine
                    nVal.SetNull = True
                    rValue = nVal
                    Return rValue

                End If

                nVal = New CPolyLine

                ' get its bounding box it will be redundant
                FileGet(ShpFileHandle, X)
                ' The box is stored Xmin, Ymin, Xmax, Ymax, so the four reads fill Left, Bottom,
                ' Right and Top in that order.
                nVal.Left_Renamed = X
                FileGet(ShpFileHandle, X)
                nVal.Bottom = X
                FileGet(ShpFileHandle, X)
                nVal.Right_Renamed = X
                FileGet(ShpFileHandle, X)
                nVal.Top = X


                Dim NumParts, NumPoints As Integer

                FileGet(ShpFileHandle, NumParts)
                FileGet(ShpFileHandle, NumPoints)

                ' Checked before the parts array is sized from NumParts, so a negative or
                ' oversized count read from the file raises instead of allocating or reading past
                ' the end.
                If Not CountsFitFile(NumParts, NumPoints) Then
                    Err.Raise(IShape.ERRORCODES.InvalidObject, "CShapeFile::ReadPolyLine", "The part or point count does not fit the main file.")
                End If

                ' Sized from the checked count; FileGet then fills it with NumParts 4-byte start
                ' indexes, and NumParts 0 gives an empty array and no parts.
                Dim parts(NumParts - 1) As Integer

                FileGet(ShpFileHandle, parts)

                ' Start indexes must lie in 0 to NumPoints and never decrease, so every range the
                ' loop below walks has a non-negative length.
                If Not PartIndexesValid(parts, NumPoints) Then
                    Err.Raise(IShape.ERRORCODES.InvalidObject, "CShapeFile::ReadPolyLine", "The part indexes do not match the point count.")
                End If

                ' Part k takes points parts(k) to parts(k + 1) - 1, and the last part runs to
                ' NumPoints - 1. With parts {0, 3} and NumPoints 5, part 0 gets points 0 to 2 and
                ' part 1 gets 3 and 4. The loop variables only count; the coordinates come
                ' sequentially from the file.
                For k = 0 To NumParts - 1
                    aPart = New CPart
                    If k <> NumParts - 1 Then
                        For i = parts(k) To parts(k + 1) - 1
                            aPoint = New CPoint
                            FileGet(ShpFileHandle, X)
                            FileGet(ShpFileHandle, Y)
                            aPoint.X = X
                            aPoint.Y = Y
                            aPart.Add(aPoint)
                        Next
                    Else
                        For i = parts(k) To NumPoints - 1
                            aPoint = New CPoint
                            FileGet(ShpFileHandle, X)
                            FileGet(ShpFileHandle, Y)
                            aPoint.X = X
                            aPoint.Y = Y
                            aPart.Add(aPoint)
                        Next i
                    End If
                    nVal.Add(aPart)
                Next
                rValue = nVal
            Else
                Err.Raise(IShape.ERRORCODES.RecordsNotMatch, "CShapeFile::ReadPolyLine", "Index Record does not match main file Record")
            End If
        Else
            Err.Raise(IShape.ERRORCODES.OffsetPastEOF, "CShapeFile::ReadPolyLine", "The offset read from index file is larger then the mainfile size")
        End If

        ReadPolyLine = rValue

    End Function


    ''' <summary>
    ''' The same layout and checks as ReadPolyLine, returning a CPolygon whose parts are built the
    ''' same way.
    ''' </summary>
    Private Function ReadPolygon(ByVal index As Integer) As CPolygon

        Dim k, i As Integer
        Dim recShapeType As Integer
        Dim X, Y As Double

        Dim rValue As CPolygon
        Dim nVal As CPolygon


        Dim aPart As CPart
        Dim aPoint As CPoint

        If FindOffset(index) Then

            ' the offset points to the start of our specific record
            GetRecordHeader(ShxRecordHeader.offset * 2 + 1)

            ' check the shape type for overall sanity
            If ShpRecordHeader.RecordNumber = index Then

                ' get shape type
                FileGet(ShpFileHandle, recShapeType)

                ' check shape type agaist class's
                If recShapeType <> shapeType And recShapeType <> SHAPEFILETYPE.typeNullShape Then
                    Err.Raise(IShape.ERRORCODES.ShapeNotMatch, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")

                ElseIf recShapeType = SHAPEFILETYPE.typeNullShape Then

                    nVal = New CPolygon
                    nVal.SetNull = True
                    rValue = nVal
                    Return rValue

                End If


                nVal = New CPolygon


                ' get its bounding box it will be redundant
                FileGet(ShpFileHandle, X)
                nVal.Left_Renamed = X


                FileGet(ShpFileHandle, X)
                nVal.Bottom = X

                FileGet(ShpFileHandle, X)
                nVal.Right_Renamed = X

                FileGet(ShpFileHandle, X)
                nVal.Top = X


                Dim NumParts, NumPoints As Integer

                FileGet(ShpFileHandle, NumParts)
                FileGet(ShpFileHandle, NumPoints)

                If Not CountsFitFile(NumParts, NumPoints) Then
                    Err.Raise(IShape.ERRORCODES.InvalidObject, "CShapeFile::ReadPolygon", "The part or point count does not fit the main file.")
                End If

                Dim parts(NumParts - 1) As Integer

                FileGet(ShpFileHandle, parts)

                If Not PartIndexesValid(parts, NumPoints) Then
                    Err.Raise(IShape.ERRORCODES.InvalidObject, "CShapeFile::ReadPolygon", "The part indexes do not match the point count.")
                End If

                For k = 0 To NumParts - 1

                    aPart = New CPart

                    ' The same split as ReadPolyLine: each range runs between consecutive start
                    ' indexes, and the last one runs up to NumPoints - 1.
                    If k <> NumParts - 1 Then
                        For i = parts(k) To parts(k + 1) - 1

                            aPoint = New CPoint

                            FileGet(ShpFileHandle, X)
                            FileGet(ShpFileHandle, Y)
                            aPoint.X = X
                            aPoint.Y = Y

                            aPart.Add(aPoint)

                        Next
                    Else
                        For i = parts(k) To NumPoints - 1

                            aPoint = New CPoint

                            FileGet(ShpFileHandle, X)
                            FileGet(ShpFileHandle, Y)
                            aPoint.X = X
                            aPoint.Y = Y

                            aPart.Add(aPoint)

                        Next i
                    End If
                    nVal.Add(aPart)


                Next

                rValue = nVal

            Else
                Err.Raise(IShape.ERRORCODES.RecordsNotMatch, "CShapeFile::ReadPolygon", "Index Record does not match main file Record")
            End If
        Else
            Err.Raise(IShape.ERRORCODES.OffsetPastEOF, "CShapeFile::ReadPolygon", "The offset read from index file is larger then the mainfile size")
        End If

        ReadPolygon = rValue

    End Function

    ''' <summary>
    ''' A multipoint record has no parts: after the shape type and bounding box come the point count
    ''' and that many X,Y pairs, each added straight to the CMultiPoint.
    ''' </summary>
    Private Function ReadMultiPoint(ByVal index As Integer) As CMultiPoint

        Dim i As Integer
        Dim recShapeType As Integer
        Dim X, Y, junk As Double

        Dim rValue As CMultiPoint
        Dim nVal As CMultiPoint

        Dim aPoint As CPoint


        If FindOffset(index) Then

            ' the offset points to the start of our specific record
            GetRecordHeader(ShxRecordHeader.offset * 2 + 1)

            ' check the shape type for overall sanity
            If ShpRecordHeader.RecordNumber = index Then

                ' get shape type
                FileGet(ShpFileHandle, recShapeType)


                ' check shape type agaist class's
                If recShapeType <> shapeType And recShapeType <> SHAPEFILETYPE.typeNullShape Then
                    Err.Raise(IShape.ERRORCODES.ShapeNotMatch, "C_ShapeFile::ReadPolys", "A shape type does not match main header type.")

                ElseIf recShapeType = SHAPEFILETYPE.typeNullShape Then

                    nVal = New CMultiPoint
                    nVal.SetNull = True
                    rValue = nVal
                    Return rValue

                End If


                nVal = New CMultiPoint

                ' get its bounding box it will be redundant
                FileGet(ShpFileHandle, junk)
                ' The same Xmin, Ymin, Xmax, Ymax order as the other readers.
                nVal.Left_Renamed = junk
                FileGet(ShpFileHandle, junk)
                nVal.Bottom = junk
                FileGet(ShpFileHandle, junk)
                nVal.Right_Renamed = junk
                FileGet(ShpFileHandle, junk)
                nVal.Top = junk


                Dim nPoints As Integer

                FileGet(ShpFileHandle, nPoints)

                ' Passing 0 parts makes the check require only 16 bytes per point from the current
                ' position.
                If Not CountsFitFile(0, nPoints) Then
                    Err.Raise(IShape.ERRORCODES.InvalidObject, "C_ShapeFile::ReadMultiPoint", "The point count does not fit the main file.")
                End If

                For i = 0 To nPoints - 1

                    aPoint = New CPoint

                    FileGet(ShpFileHandle, X)
                    FileGet(ShpFileHandle, Y)

                    aPoint.X = X
                    aPoint.Y = Y

                    nVal.Add(aPoint)

                Next


                rValue = nVal

            Else
                Err.Raise(IShape.ERRORCODES.RecordsNotMatch, "CShape_IO::ReadMultiPoint", "Index Record does not match main file Record")
            End If
        Else
            Err.Raise(IShape.ERRORCODES.OffsetPastEOF, "C_ShapeFile::ReadMultiPoint", "The offset read from index file is larger then the mainfile size")
        End If

        ReadMultiPoint = rValue

    End Function

    '	************************************************************************
    ' Private Function FindOffset() As Boolean
    '	Finds the offset into the main file for the given record number
    '	Assumes the .shx file is open 
    '	************************************************************************
    Private Function FindOffset(ByVal RecordNumber As Integer) As Boolean
        ' 1-based byte position of the index entry for RecordNumber.
        Dim FPos As Integer

        ' Both branches give 100 + (RecordNumber - 1) * 8 + 1, so record 1 is at byte 101 and
        ' record 4 at byte 125.
        If RecordNumber = 1 Then
            FPos = FILESIZES.MainHeaderSize + 1
        Else
            FPos = FILESIZES.MainHeaderSize + ((RecordNumber - 1) * _
                FILESIZES.IndexRecSize) + 1
        End If

        ' LOF is the .shx size in bytes, records added since open included, and the last 8-byte
        ' entry starts 7 bytes before its end. With two records the file is 116 bytes: entry 2
        ' at 109 passes, and entry 3 at 117 returns False.
        If FPos > LOF(ShxFileHandle) - 7 Then
            Return False
        End If

        ' get record Header
        FileGet(ShxFileHandle, ShxRecordHeader, (FPos))

        ' swap bytes
        ShxRecordHeader.ContentLength = Swap_32(ShxRecordHeader.ContentLength)
        ' Swapped into native order; offset and ContentLength stay in 16-bit words for the caller
        ' to convert.
        ShxRecordHeader.offset = Swap_32(ShxRecordHeader.offset)

        Return True

    End Function

    ''' <summary>
    ''' Tells whether NumParts 4-byte indexes and NumPoints 16-byte X,Y pairs fit between the
    ''' current .shp position and the end of the file, so corrupt counts are rejected before arrays
    ''' are sized. Negative counts fail outright.
    ''' </summary>
    Private Function CountsFitFile(ByVal NumParts As Integer, ByVal NumPoints As Integer) As Boolean
        If NumParts < 0 Or NumPoints < 0 Then
            Return False
        End If
        ' The 4L literal makes the sum a Long, so large counts cannot overflow Integer. LOF - Seek
        ' + 1 counts the bytes from the current position on: with LOF 1000 and Seek 901 that is
        ' 100 bytes, enough for 2 parts and 5 points (8 + 80 = 88).
        Return 4L * NumParts + 16L * NumPoints <= LOF(ShpFileHandle) - Seek(ShpFileHandle) + 1
    End Function

    ''' <summary>
    ''' Accepts start indexes that lie in 0 to NumPoints and never decrease; equal neighbours, which
    ''' give an empty part, pass, and an empty array is valid.
    ''' </summary>
    Private Function PartIndexesValid(ByVal parts() As Integer, ByVal NumPoints As Integer) As Boolean
        Dim k As Integer
        For k = 0 To parts.Length - 1
            If parts(k) < 0 Or parts(k) > NumPoints Then
                Return False
            End If
            If k > 0 AndAlso parts(k) < parts(k - 1) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reverses the four bytes of n to convert between the big-endian header fields and native
    ''' integers. It is its own inverse, so the same call serves reading and writing. Each byte is
    ''' masked into its own slot, so the sum never carries: &amp;H12345678 gives &amp;H78 +
    ''' &amp;H3400 + &amp;H560000 + &amp;H78000000 = &amp;H78563412.
    ''' </summary>
    Private Function Swap_32(ByRef n As Integer) As Integer
        Dim b1, b2, b3, b4 As Integer
        ' The shift right by 8 copies sign bits into the top of a negative n, and the mask clears
        ' them before the final shift, so &H80000000 yields &H80.
        b1 = ((n >> 8) And &HFF0000) >> 16
        b2 = (n And &HFF0000) >> 8
        b3 = (n And &HFF00) << 8
        b4 = (n And &HFF) << 24

        Return b1 + b2 + b3 + b4

    End Function

    ''' <summary>
    ''' Writes the same 100-byte header to both files at their current position, which is the
    ''' start on create. FileCode and FileLength (50 words, the header alone) are swapped first
    ''' so they land big-endian. Version and shapeType are written little-endian.
    ''' </summary>
    Private Sub PutMainHeaders()

        ShxMainFileHeader.FileCode = Swap_32(shpFileCode)
        ShxMainFileHeader.FileLength = Swap_32(FILESIZES.MainHeaderSize / 2)
        ShxMainFileHeader.version = 1000
        ShxMainFileHeader.shapeType = shapeType
        ShxMainFileHeader.u1 = 0
        ShxMainFileHeader.u2 = 0
        ShxMainFileHeader.u3 = 0
        ShxMainFileHeader.u4 = 0
        ShxMainFileHeader.u5 = 0
        ' Only the X and Y box is kept up to date, later by PutExtent; the Z and M ranges are
        ' written as zero.
        ShxMainFileHeader.BndBoxXmax = Extent.Right_Renamed
        ShxMainFileHeader.BndBoxXmin = Extent.Left_Renamed
        ShxMainFileHeader.BndBoxYmax = Extent.Top
        ShxMainFileHeader.BndBoxYmin = Extent.Bottom
        ShxMainFileHeader.BndBoxMmax = 0
        ShxMainFileHeader.BndboxMmin = 0
        ShxMainFileHeader.BndBoxZmax = 0
        ShxMainFileHeader.BndBoxZmin = 0

        ShpMainFileHeader.FileCode = Swap_32(shpFileCode)
        ShpMainFileHeader.FileLength = Swap_32(FILESIZES.MainHeaderSize / 2)
        ShpMainFileHeader.version = 1000
        ShpMainFileHeader.shapeType = shapeType
        ShpMainFileHeader.u1 = 0
        ShpMainFileHeader.u2 = 0
        ShpMainFileHeader.u3 = 0
        ShpMainFileHeader.u4 = 0
        ShpMainFileHeader.u5 = 0
        ShpMainFileHeader.BndBoxXmax = Extent.Right_Renamed
        ShpMainFileHeader.BndBoxXmin = Extent.Left_Renamed
        ShpMainFileHeader.BndBoxYmax = Extent.Top
        ShpMainFileHeader.BndBoxYmin = Extent.Bottom
        ShpMainFileHeader.BndBoxMmax = 0
        ShpMainFileHeader.BndboxMmin = 0
        ShpMainFileHeader.BndBoxZmax = 0
        ShpMainFileHeader.BndBoxZmin = 0

        ' With no position given, each FilePut writes wherever that file's pointer stands, so this
        ' must be the first write after opening.
        FilePut(ShpFileHandle, ShpMainFileHeader)
        FilePut(ShxFileHandle, ShxMainFileHeader)
    End Sub

    ''' <summary>
    ''' Appends a null record: an index entry pointing at the current end of the .shp, then a
    ''' record whose 2-word content is only shape type 0, then both FileLength fields. The index
    ''' entry goes first because its offset is taken from the .shp length before the record is
    ''' appended.
    ''' </summary>
    Private Sub PutNull()
        ' The new record will start at byte LOF + 1, which is word offset LOF / 2; for a file
        ' holding only its header that is 100 / 2 = 50.
        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32(2))

        ' Numbered one past the current count, so records are numbered from 1 in the order they
        ' are added.
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(2))
        FilePut(ShpFileHandle, 0)

        ' After one null record on a new file the .shp is 100 + 8 + 4 = 112 bytes, stored as 56
        ' words, and the .shx is 108 bytes, stored as 54 words.
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), HEADEROFFSETS.FileLength)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), HEADEROFFSETS.FileLength)

        ' PutNull does not call PutExtent, so null records leave the header box unchanged.
        RecordCount += 1
    End Sub

    ''' <summary>
    ''' Appends a point record in the same index-then-record sequence as PutNull. The content length
    ''' of 10 words covers the 4-byte shape type and two 8-byte coordinates, 20 bytes, so the first
    ''' point on a new file leaves the .shp at 128 bytes, 64 words.
    ''' </summary>
    Private Sub PutPoint(ByRef aPoint As CPoint)


        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32(10))

        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(10))
        FilePut(ShpFileHandle, shapeType)
        FilePut(ShpFileHandle, aPoint.X)
        FilePut(ShpFileHandle, aPoint.Y)


        ' The Record offsets (Content lengths) should be supplied in 2 byte units
        ' such as to use this index manipulation must be made as if dealing with
        ' 2 byte units.

        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), HEADEROFFSETS.FileLength)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), HEADEROFFSETS.FileLength)

        ' The count is raised before PutExtent runs, because PutExtent reads RecordCount = 1 as
        ' the first record and replaces the extent instead of widening it.
        RecordCount += 1

        PutExtent(aPoint)
    End Sub

    ''' <summary>
    ''' Appends a multi-part record in the layout ReadPolyLine expects. The start indexes and total
    ''' point count are gathered in one pass over the parts before anything is written, because the
    ''' record length is needed first for the index entry and the record header.
    ''' </summary>
    Private Sub PutPolyLine(ByRef aShape As CPolyLine)
        Dim aPart As CPart
        Dim aPoint As CPoint

        Dim RecLength, npoints, nparts, partnum As Integer
        Dim parts() As Integer

        Dim TestShape As _IShape = aShape

        nparts = aShape.Count
        npoints = 0

        ReDim parts(nparts - 1)

        partnum = 0

        'Sets the parts() array to the add point index of each point inserted
        'get point counts for each part
        For Each aPart In aShape
            ' parts(k) is the number of points in all earlier parts: with part sizes 3 and 2,
            ' npoints becomes 3 and then 5, and parts becomes {0, 3}.
            npoints += aPart.Count

            'set up the indexing array
            If partnum = 0 Then ' first part
                parts(partnum) = 0  'by definition
            Else
                parts(partnum) = npoints - aPart.Count
            End If
            partnum = partnum + 1 ' increment part counter
        Next

        'calculates an Record length from the
        ' add point index (4 Byte) +
        ' point coord total (npoints * 2 * 8 Byte) 16 *npoints +
        ' curent header size (8 Byte) 8 +
        ' without parts / points in ShapType (4 Byte) 4 +
        ' part & point count (2 Byte + 2 Byte) 4 +
        ' part indexes 4 * nparts =
        ' <- n Byte ->  =  24 + 4 * nparts + 16 * npoints    <- Byte ->

        RecLength = 4 * nparts + 16 * npoints + 44


        ' <- Byte ->
        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        ' RecLength counts the bytes written after the 8-byte record header: 4 for the shape type,
        ' 32 for the box, 8 for the two counts, 4 per part index and 16 per point. Two parts of 3
        ' and 2 points give 8 + 80 + 44 = 132 bytes, stored as 66 words.
        FilePut(ShxFileHandle, Swap_32(RecLength / 2))


        ' <- Byte ->
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(RecLength / 2))

        FilePut(ShpFileHandle, shapeType)

        ' get bounds from shape
        FilePut(ShpFileHandle, TestShape.Left_Renamed)
        ' The box comes from the shape's own bounds through _IShape and is written in the Xmin,
        ' Ymin, Xmax, Ymax order the readers use.
        FilePut(ShpFileHandle, TestShape.Bottom)
        FilePut(ShpFileHandle, TestShape.Right_Renamed)
        FilePut(ShpFileHandle, TestShape.Top)

        'then we add the parts, then the points
        FilePut(ShpFileHandle, nparts)
        FilePut(ShpFileHandle, npoints)

        'add the parts
        FilePut(ShpFileHandle, parts)

        ' Points are written part by part in the same enumeration order used to build parts, so
        ' each start index matches its part's first point.
        For Each aPart In aShape
            For Each aPoint In aPart
                FilePut(ShpFileHandle, aPoint.X)
                FilePut(ShpFileHandle, aPoint.Y)
            Next aPoint
        Next aPart

        ' Both lengths are rewritten only after the whole record is appended, so LOF already
        ' includes it.
        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), HEADEROFFSETS.FileLength)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), HEADEROFFSETS.FileLength)

        RecordCount += 1

        PutExtent(aShape)

    End Sub

    ''' <summary>
    ''' Writes a polygon record exactly as PutPolyLine does; only the parameter's class differs, and
    ''' the file's shapeType is written as the record type.
    ''' </summary>
    Private Sub PutPolygon(ByRef aShape As CPolygon)
        Dim aPart As CPart
        Dim aPoint As CPoint

        Dim RecLength As Integer
        Dim npoints As Integer
        Dim nparts As Integer
        Dim partnum As Integer
        Dim parts() As Integer

        Dim TestShape As _IShape = aShape

        nparts = aShape.Count
        npoints = 0

        ReDim parts(nparts - 1)

        partnum = 0

        'Sets the parts() array to the add point index of each point inserted
        'get point counts for each part
        For Each aPart In aShape
            npoints += aPart.Count

            'set up the indexing array
            If partnum = 0 Then ' first part
                parts(partnum) = 0  'by definition
            Else
                parts(partnum) = npoints - aPart.Count
            End If
            partnum = partnum + 1 ' increment part counter
        Next

        'calculates an Record length from the
        ' add point index (4 Byte) +
        ' point coord total (npoints * 2 * 8 Byte) 16 *npoints +
        ' curent header size (8 Byte) 8 +
        ' without parts / points in ShapType (4 Byte) 4 +
        ' part & point count (2 Byte + 2 Byte) 4 +
        ' part indexes 4 * nparts =
        ' <- n Byte ->  =  24 + 4 * nparts + 16 * npoints    <- Byte ->

        RecLength = 4 * nparts + 16 * npoints + 44


        ' <- Byte ->
        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32(RecLength / 2))


        ' <- Byte ->
        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(RecLength / 2))

        FilePut(ShpFileHandle, shapeType)

        ' get bounds from shape
        FilePut(ShpFileHandle, TestShape.Left_Renamed)
        FilePut(ShpFileHandle, TestShape.Bottom)
        FilePut(ShpFileHandle, TestShape.Right_Renamed)
        FilePut(ShpFileHandle, TestShape.Top)

        'then we add the parts, then the points
        FilePut(ShpFileHandle, nparts)
        FilePut(ShpFileHandle, npoints)

        'add the parts
        FilePut(ShpFileHandle, parts)

        For Each aPart In aShape
            For Each aPoint In aPart
                FilePut(ShpFileHandle, aPoint.X)
                FilePut(ShpFileHandle, aPoint.Y)
            Next aPoint
        Next aPart

        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), HEADEROFFSETS.FileLength)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), HEADEROFFSETS.FileLength)

        RecordCount += 1

        PutExtent(aShape)

    End Sub

    ''' <summary>
    ''' Appends a multipoint record: shape type, bounding box, point count and the points, with no
    ''' parts. RecLength is 4 + 32 + 4 = 40 bytes plus 16 per point, so three points give 88 bytes,
    ''' stored as 44 words.
    ''' </summary>
    Private Sub PutMultiPoint(ByRef aShape As CMultiPoint)

        ' (4 * 8) + 4 + (16 * NumPoints)
        Dim RecLength, NumPoints As Integer

        Dim TestShape As _IShape = aShape
        Dim aPoint As CPoint

        NumPoints = aShape.Count

        RecLength = 40 + (16 * NumPoints)

        FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
        FilePut(ShxFileHandle, Swap_32(RecLength / 2))


        FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
        FilePut(ShpFileHandle, Swap_32(RecLength / 2))

        FilePut(ShpFileHandle, shapeType)

        ' this relies on the interface implementation
        FilePut(ShpFileHandle, TestShape.Left_Renamed)
        FilePut(ShpFileHandle, TestShape.Bottom)
        FilePut(ShpFileHandle, TestShape.Right_Renamed)
        FilePut(ShpFileHandle, TestShape.Top)
        FilePut(ShpFileHandle, NumPoints)

        For Each aPoint In aShape
            FilePut(ShpFileHandle, aPoint.X)
            FilePut(ShpFileHandle, aPoint.Y)
        Next aPoint

        FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), HEADEROFFSETS.FileLength)
        FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), HEADEROFFSETS.FileLength)

        RecordCount += 1

        PutExtent(aShape)

    End Sub

    ''' <summary>
    ''' Merges a newly written shape's bounds into Extent and, only when something changed, patches
    ''' the four box doubles in both headers at their fixed offsets. It must run after RecordCount
    ''' is raised: a count of 1 means this is the first record, whose box replaces the extent
    ''' outright, and later shapes can only widen it.
    ''' </summary>
    Private Sub PutExtent(ByRef aShape As Object)
        ' check for new bounds data
        Dim SetBounds As Boolean

        Dim TestShape As _IShape = aShape
        SetBounds = False


        If RecordCount = 1 Then
            ' for the first record we assign the first shapes extent to the file extent
            Extent.Left_Renamed = TestShape.Left_Renamed
            Extent.Right_Renamed = TestShape.Right_Renamed
            Extent.Top = TestShape.Top
            Extent.Bottom = TestShape.Bottom
            SetBounds = True
        Else

            If TestShape.Left_Renamed < Extent.Left_Renamed Then
                Extent.Left_Renamed = TestShape.Left_Renamed
                SetBounds = True
            End If

            If TestShape.Right_Renamed > Extent.Right_Renamed Then
                Extent.Right_Renamed = TestShape.Right_Renamed
                SetBounds = True
            End If

            ' Y grows upward here: a larger Top or a smaller Bottom widens the box, matching Top =
            ' Ymax and Bottom = Ymin.
            If TestShape.Top > Extent.Top Then
                Extent.Top = TestShape.Top
                SetBounds = True
            End If

            If TestShape.Bottom < Extent.Bottom Then
                Extent.Bottom = TestShape.Bottom
                SetBounds = True
            End If
        End If

        ' now write if needed
        If SetBounds Then
            ' get bounds from shape
            FilePut(ShpFileHandle, Extent.Right_Renamed, HEADEROFFSETS.Xmax)
            FilePut(ShpFileHandle, Extent.Left_Renamed, HEADEROFFSETS.Xmin)
            FilePut(ShpFileHandle, Extent.Top, HEADEROFFSETS.Ymax)
            FilePut(ShpFileHandle, Extent.Bottom, HEADEROFFSETS.Ymin)

            ' The .shx header carries the same box as the .shp, so both are patched, with the
            ' doubles written unswapped as the reader expects.
            FilePut(ShxFileHandle, Extent.Right_Renamed, HEADEROFFSETS.Xmax)
            FilePut(ShxFileHandle, Extent.Left_Renamed, HEADEROFFSETS.Xmin)
            FilePut(ShxFileHandle, Extent.Top, HEADEROFFSETS.Ymax)
            FilePut(ShxFileHandle, Extent.Bottom, HEADEROFFSETS.Ymin)
        End If

    End Sub

    ''' <summary>
    ''' Reads the 8-byte record header at the given 1-based byte position and swaps both fields. It
    ''' leaves the .shp pointer just past the header, which is where the Read functions' next
    ''' FileGet expects the shape type.
    ''' </summary>
    Private Sub GetRecordHeader(ByRef offset As Integer)

        FileGet(ShpFileHandle, ShpRecordHeader, offset)

        ' swap bytes
        ShpRecordHeader.ContentLength = Swap_32(ShpRecordHeader.ContentLength)
        ShpRecordHeader.RecordNumber = Swap_32(ShpRecordHeader.RecordNumber)

    End Sub


    ''' <summary>
    ''' Runs from New, so Extent exists before SetFileSpec or the bound properties use it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ShpIsOpen = False
        ShxIsOpen = False
        Extent = New CRect
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Closes both files, clears the open flags and drops the extent.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        FileClose(ShpFileHandle)
        ShpIsOpen = False
        FileClose(ShxFileHandle)
        ShxIsOpen = False
        Extent = Nothing
    End Sub

End Class
