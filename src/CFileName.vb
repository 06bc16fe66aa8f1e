' Holds one file specification string. It validates the string when it is set, then reads or
' replaces its base name and extension by finding the last backslash and the last dot in it.
' SetFileSpec must succeed first, because the other accessors assume FN already has a backslash
' and a dot after it, which only SetFileSpec enforces. Each accessor rescans FN on every call, and
' no positions are cached. Failures are reported through Err.Raise with the codes in
' C_FileName_ERRORS.
Option Strict Off
Option Explicit On
Friend Class CFileName

    '                 Error codes enumerated type
    Enum C_FileName_ERRORS
        ''' <summary>
        ''' Error numbers passed to Err.Raise by the setters.
        ''' </summary>
        FileSpecNotInitilized = &H80040202
        invalidFileSpec = &H80040203
    End Enum

    '------------------------------
    'Constructor
    '------------------------------
    Private Sub Class_Initialize_Renamed()

        ' FN starts empty, so GetBaseName returns an empty string until a spec has been set.
        FN = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    '
    '           Local variables
    '
    Private FN As String

    '------------------------------
    ' Method builds the file spec
    '------------------------------
    Public WriteOnly Property SetFileSpec() As String
        Set(ByVal FileSpec As String)
            ' The checks run in order and the first failure raises invalidFileSpec; FN is assigned
            ' only at the end, so a rejected spec leaves the previous value in place. Example:
            ' C:\data\map.shp passes with drive letter C, a colon at 2, no doubled backslash or
            ' dot, the last backslash at 8 and the last dot at 12.
            Dim LenFile As Integer 'local variables
            Dim DotPos As Integer
            Dim LastSlash As Integer
            Dim charptr As String
            Dim i As Integer

            LenFile = Len(FileSpec)

            'format validation for fielspec
            '---------------------------------
            If LenFile = 0 Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            End If

            ' The first character must be an ASCII letter in either case: codes above Z must fall
            ' in a..z, the rest in A..Z.
            charptr = Mid(FileSpec, 1, 1)
            If Asc(charptr) > Asc("Z") Then
                If Asc(charptr) < Asc("a") Or Asc(charptr) > Asc("z") Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Else
                If Asc(charptr) < Asc("A") Or Asc(charptr) > Asc("Z") Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            End If
            If Mid(FileSpec, 2, 1) <> ":" Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            End If
            ' Adjacent backslashes or adjacent dots are rejected anywhere in the string.
            For i = 1 To LenFile - 1
                If ((Mid(FileSpec, i, 1) = "\") And (Mid(FileSpec, i + 1, 1) = "\")) Or ((Mid(FileSpec, i, 1) = ".") And (Mid(FileSpec, i + 1, 1) = ".")) Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next i

            DotPos = -1
            LastSlash = -1

            For i = 1 To LenFile
                If Mid(FileSpec, i, 1) = "\" Then
                    LastSlash = i
                End If
                If Mid(FileSpec, i, 1) = "." Then
                    DotPos = i
                End If
            Next i
            ' Both loops keep the last occurrence. This check demands a backslash and a dot
            ' after it, so the file name itself has an extension.
            If LastSlash = -1 Or DotPos = -1 Or DotPos < LastSlash Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            End If


            ' Starting at position 3 skips the drive colon, so any later colon is rejected along
            ' with the other listed characters; code 34 is the double quote.
            For i = 3 To LenFile
                charptr = Mid(FileSpec, i, 1)
                If charptr = "?" Or Asc(charptr) = 34 Or charptr = "*" Or charptr = "|" Or charptr = "/" Or charptr = ">" Or charptr = "<" Or charptr = ":" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next i
            For i = LastSlash + 1 To LenFile
                charptr = Mid(FileSpec, i, 1)
                If charptr = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next i

            FN = FileSpec

        End Set
    End Property

    '------------------------------
    'Method fetches the file spec
    '------------------------------

    Public ReadOnly Property GetFileSpec() As String
        Get
            GetFileSpec = FN
        End Get
    End Property

    '------------------------------
    ' Method fetches the basename
    '------------------------------
    Public ReadOnly Property GetBaseName() As String
        Get
            ' Returns the text between the last backslash and the last dot. For C:\data\map.shp,
            ' LastSlash 8 and DotPos 12 give Mid(FN, 9, 3) = map.
            Dim LenFile As Integer 'local variables
            Dim DotPos As Integer
            Dim LastSlash As Integer
            Dim i As Integer


            LenFile = Len(FN)
            If LenFile = 0 Then
                GetBaseName = ""
                Exit Property
            End If

            For i = 1 To LenFile
                If Mid(FN, i, 1) = "\" Then
                    LastSlash = i
                End If
                If Mid(FN, i, 1) = "." Then
                    DotPos = i
                End If
            Next i

            GetBaseName = Mid(FN, LastSlash + 1, DotPos - LastSlash - 1)
        End Get
    End Property

    '------------------------------
    ' Method sets the basename
    '------------------------------
    Public WriteOnly Property SetBaseName() As String
        Set(ByVal BaseName As String)
            ' Rebuilds FN from everything up to the last backslash, then the new name, then the
            ' last dot and what follows it. For C:\data\map.shp and roads this gives C:\data\ &
            ' roads & .shp = C:\data\roads.shp.
            Dim LenFile As Integer 'local variables
            Dim DotPos As Integer
            Dim LastSlash As Integer
            Dim charptr As String
            Dim i As Integer
            Dim PathPrefix As String
            Dim ExtentionPath As String

            If Len(BaseName) = 0 Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
            End If

            For i = 1 To Len(BaseName)
                charptr = Mid(BaseName, i, 1)
                ' The new name may not contain any of the characters SetFileSpec rejects, nor a
                ' backslash, so the path part of FN stays intact.
                If charptr = "?" Or Asc(charptr) = 34 Or charptr = "*" Or charptr = "|" Or charptr = "/" Or charptr = ">" Or charptr = "<" Or charptr = ":" Or charptr = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
                End If
            Next i

            LenFile = Len(FN)

            For i = 1 To LenFile
                If Mid(FN, i, 1) = "\" Then
                    LastSlash = i
                End If
                If Mid(FN, i, 1) = "." Then
                    DotPos = i
                End If
            Next i

            PathPrefix = Mid(FN, 1, LastSlash)
            ExtentionPath = Mid(FN, DotPos, LenFile - DotPos + 1)
            FN = PathPrefix & BaseName & ExtentionPath
        End Set
    End Property

    '------------------------------
    ' Method fetches the Extension
    '------------------------------
    Public ReadOnly Property GetExtension() As String
        Get
            ' Returns the text after the last dot: for C:\data\map.shp, Mid(FN, 13, 3) = shp. With
            ' FN empty, DotPos stays 0 and the result is empty.
            Dim LenFile As Integer 'local variables
            Dim DotPos As Integer
            Dim i As Integer

            LenFile = Len(FN)
            For i = 1 To LenFile
                If Mid(FN, i, 1) = "." Then
                    DotPos = i
                End If
            Next i
            GetExtension = Mid(FN, (DotPos + 1), Len(FN) - DotPos)
        End Get
    End Property

    '------------------------------
    ' Method sets the extention
    '------------------------------
    Public WriteOnly Property SetExtension() As String
        Set(ByVal Extension As String)
            ' Keeps FN up to and including the last dot and appends the new extension, which is
            ' given without a leading dot. For example, C:\data\map.shp with dbf becomes
            ' C:\data\map.dbf.
            Dim LenFile As Integer 'local variables
            Dim DotPos As Integer
            Dim charptr As String
            Dim i As Integer
            Dim PathPrefix As String

            If Len(Extension) = 0 Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
            End If

            For i = 1 To Len(Extension)
                charptr = Mid(Extension, i, 1)
                If charptr = "?" Or Asc(charptr) = 34 Or charptr = "*" Or charptr = "|" Or charptr = "/" Or charptr = ">" Or charptr = "<" Or charptr = ":" Or charptr = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetExtension", "The FileSpec is invalid")
                End If
            Next i

            LenFile = Len(FN)

            For i = 1 To LenFile
                If Mid(FN, i, 1) = "." Then
                    DotPos = i
                End If
            Next i

            PathPrefix = Mid(FN, 1, DotPos)
            FN = PathPrefix & Extension
        End Set
    End Property

End Class

' ****************************************************************************
' *
' * NAME:   CFileName.cls
' *
' * SYNOPSIS:  Object used to build file specifications
' *     and for getting the individual component of a filespec
' *
' * DESCRIPTION:  This class module builds file specifications
' *     and also provides methods to access only the
' *     components of the file spec.
' *     Pupose:  The contructed file spec is used for opening
' *     files from different directories for input.
' *
' *
' * VERSION: 1.0
' *************************************************************
