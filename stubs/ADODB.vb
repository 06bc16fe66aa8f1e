' Stand-in for ADODB (ActiveX Data Objects) with the Jet dBase IV provider, which is COM and not to
' be had here: only the members ShapeModule calls. A connection names a folder, "Select * from T"
' reads the dBase III/IV table T.DBF in it, and a recordset can also be built in memory from
' appended fields.
Namespace Global.ADODB
    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockOptimistic = 3
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adDouble = 5
        adDate = 7
        adBoolean = 11
        adVariant = 12
        adVarWChar = 202
    End Enum

    Public Class Connection
        Public CursorLocation As CursorLocationEnum
        Public State As ObjectStateEnum
        Friend Folder As String

        ''' <summary>
        ''' Only Data Source is read: the folder whose .DBF files are the tables.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String)
            Folder = System.Text.RegularExpressions.Regex.Match(ConnectionString, "Data Source=([^;]*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            State = ObjectStateEnum.adStateOpen
        End Sub

        Public Sub Close()
            State = ObjectStateEnum.adStateClosed
        End Sub
    End Class

    Public Class Field
        Public Name As String
        Public Type As DataTypeEnum
        Public DefinedSize As Integer
        Friend Owner As Recordset
        Friend Ordinal As Integer

        ''' <summary>
        ''' The value of this field in the recordset's current record.
        ''' </summary>
        Public Property Value() As Object
            Get
                Return Owner.CurrentRow()(Ordinal)
            End Get
            Set(ByVal aValue As Object)
                Owner.CurrentRow()(Ordinal) = aValue
            End Set
        End Property
    End Class

    Public Class Fields
        Private ReadOnly List As New System.Collections.Generic.List(Of Field)
        Friend Owner As Recordset

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 0-based index, or by name without regard to case.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    For Each aField As Field In List
                        If String.Equals(aField.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return aField
                    Next
                    Err.Raise(3265, "ADODB.Fields", "Item cannot be found in the collection corresponding to the requested name or ordinal.")
                End If
                ' Real ADO raises error 3265 for an ordinal outside the collection as well as for
                ' an unknown name. Here an index out of range reaches the list and throws
                ' ArgumentOutOfRangeException instead.
                Return List(CInt(Index))
            End Get
        End Property

        Public Sub Append(ByVal Name As String, ByVal Type As DataTypeEnum, Optional ByVal DefinedSize As Integer = 0)
            List.Add(New Field With {.Name = Name, .Type = Type, .DefinedSize = DefinedSize, .Owner = Owner, .Ordinal = List.Count})
        End Sub
    End Class

    Public Class Recordset
        Public ReadOnly Fields As New Fields
        Public CursorType As CursorTypeEnum
        Public LockType As LockTypeEnum
        Public State As ObjectStateEnum
        Private ReadOnly Rows As New System.Collections.Generic.List(Of Object())
        Private Position As Integer

        Public Sub New()
            Fields.Owner = Me
        End Sub

        ''' <summary>
        ''' Opens a recordset built in memory from the fields appended so far.
        ''' </summary>
        Public Sub Open()
            State = ObjectStateEnum.adStateOpen
        End Sub

        ''' <summary>
        ''' Runs "Select * from table" against the connection's folder: the table is the file
        ''' table.DBF there. Deleted records are skipped; blank values come back as Nothing.
        ''' </summary>
        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Source, "^\s*select\s+\*\s+from\s+(\w+)\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Real ADO hands any command text to the provider, but this stub accepts only Select *
            ' from one bare table name and raises error 3001 for anything else, such as a Where
            ' clause.
            If Not m.Success Then Err.Raise(3001, "ADODB.Recordset", "Only Select * from <table> is supported: " & Source)
            Me.CursorType = CursorType
            Me.LockType = LockType
            Dim data() As Byte = System.IO.File.ReadAllBytes(ActiveConnection.Folder.TrimEnd("\"c, "/"c) & "\" & m.Groups(1).Value & ".DBF")
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
            Dim kinds As New System.Collections.Generic.List(Of Char)
            Dim pos As Integer = 32
            Do While data(pos) <> &HD
                Dim name As String = latin1.GetString(data, pos, 11).Split(ChrW(0))(0)
                Dim kind As Char = ChrW(data(pos + 11))
                Select Case kind
                    Case "N"c, "F"c
                        Fields.Append(name, DataTypeEnum.adDouble, data(pos + 16))
                    Case "D"c
                        Fields.Append(name, DataTypeEnum.adDate, data(pos + 16))
                    Case "L"c
                        Fields.Append(name, DataTypeEnum.adBoolean, data(pos + 16))
                    Case Else
                        Fields.Append(name, DataTypeEnum.adVarWChar, data(pos + 16))
                End Select
                kinds.Add(kind)
                pos += 32
            Loop
            Dim headerLength As Integer = BitConverter.ToUInt16(data, 8)
            Dim recordLength As Integer = BitConverter.ToUInt16(data, 10)
            For r As Integer = 0 To BitConverter.ToInt32(data, 4) - 1
                pos = headerLength + r * recordLength
                If data(pos) = AscW("*"c) Then Continue For
                pos += 1
                Dim row(kinds.Count - 1) As Object
                For f As Integer = 0 To kinds.Count - 1
                    Dim text As String = latin1.GetString(data, pos, Fields(f).DefinedSize).TrimEnd()
                    pos += Fields(f).DefinedSize
                    If text.Trim() = "" Then Continue For
                    Select Case kinds(f)
                        Case "N"c, "F"c
                            row(f) = Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
                        Case "D"c
                            row(f) = Date.ParseExact(text.Trim(), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
                        Case "L"c
                            If "TtYy".Contains(text.Trim()) Then row(f) = True
                            If "FfNn".Contains(text.Trim()) Then row(f) = False
                        Case Else
                            row(f) = text
                    End Select
                Next
                Rows.Add(row)
            Next
            Position = 0
            State = ObjectStateEnum.adStateOpen
        End Sub

        Public ReadOnly Property RecordCount() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public Sub AddNew()
            Rows.Add(New Object(Fields.Count - 1) {})
            Position = Rows.Count - 1
        End Sub

        ''' <summary>
        ''' Field values are written straight into the record, so there is nothing left to save.
        ''' </summary>
        Public Sub Update()
        End Sub

        Public Sub MoveFirst()
            Position = 0
        End Sub

        Public Sub MoveNext()
            ' Real ADO raises an error when MoveNext is called with EOF already True. This stub
            ' keeps the position at the end and raises nothing.
            If Position < Rows.Count Then Position += 1
        End Sub

        Public Sub Close()
            Rows.Clear()
            State = ObjectStateEnum.adStateClosed
        End Sub

        Friend Function CurrentRow() As Object()
            ' A closed recordset also gets 3021 here, where real ADO reports an operation on a
            ' closed object (3704). BOF is never tracked.
            If State <> ObjectStateEnum.adStateOpen Or EOF Then Err.Raise(3021, "ADODB.Field", "Either BOF or EOF is True, or the current record has been deleted.")
            Return Rows(Position)
        End Function
    End Class
End Namespace
