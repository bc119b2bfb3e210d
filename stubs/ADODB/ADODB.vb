' Stand-in for ADO (ADODB): ADO is COM and not to be had on Linux. Only the members TALRALOR
' calls, running its SQL on an SQLite file through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Friend Db As SqliteConnection

    ''' <summary>
    ''' Takes the Data Source of an ADO connection string; the file must exist.
    ''' </summary>
    Public Sub Open(ByVal ConnectionString As String)
        Dim Teile As New System.Data.Common.DbConnectionStringBuilder()
        Teile.ConnectionString = ConnectionString
        Dim Ziel As New SqliteConnectionStringBuilder()
        Ziel.DataSource = Teile("Data Source")
        Ziel.FailIfMissing = True
        Db = New SqliteConnection(Ziel.ConnectionString)
        Db.Open()
    End Sub

    Public Sub Close()
        Db.Close()
        Db = Nothing
    End Sub

    Public ReadOnly Property State As ObjectStateEnum
        Get
            If Db Is Nothing Then Return ObjectStateEnum.adStateClosed
            Return ObjectStateEnum.adStateOpen
        End Get
    End Property
End Class

''' <summary>
''' A static cursor: Open reads all rows at once.
''' </summary>
Public Class Recordset
    Private Namen() As String
    Private Zeilen As List(Of Object())
    Private Pos As Integer

    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection,
                    ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
        If Zeilen IsNot Nothing Then Throw New InvalidOperationException("Der Vorgang ist bei geöffnetem Objekt nicht zulässig.")
        Using Befehl As New SqliteCommand(Source, ActiveConnection.Db)
            Using Leser = Befehl.ExecuteReader()
                ReDim Namen(Leser.FieldCount - 1)
                For I = 0 To Leser.FieldCount - 1
                    Namen(I) = Leser.GetName(I)
                Next
                Dim Liste As New List(Of Object())
                While Leser.Read()
                    Dim Werte(Leser.FieldCount - 1) As Object
                    Leser.GetValues(Werte)
                    ' REAL columns come as Single; SQLite stores a Double, as ADO hands it over.
                    For I = 0 To Werte.Length - 1
                        If TypeOf Werte(I) Is Single Then Werte(I) = Leser.GetDouble(I)
                    Next
                    Liste.Add(Werte)
                End While
                Zeilen = Liste
            End Using
        End Using
        Pos = 0
    End Sub

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Zeilen.Count
        End Get
    End Property

    Public Sub MoveFirst()
        Pos = 0
    End Sub

    Public Sub MoveNext()
        Pos = Pos + 1
    End Sub

    Public Sub Close()
        Zeilen = Nothing
    End Sub

    Public ReadOnly Property Fields As Field()
        Get
            Dim Felder(Namen.Length - 1) As Field
            For I = 0 To Namen.Length - 1
                Felder(I) = New Field(Me, I)
            Next
            Return Felder
        End Get
    End Property

    Friend ReadOnly Property Name(ByVal Spalte As Integer) As String
        Get
            Return Namen(Spalte)
        End Get
    End Property

    Friend ReadOnly Property Wert(ByVal Spalte As Integer) As Object
        Get
            Return Zeilen(Pos)(Spalte)
        End Get
    End Property
End Class

''' <summary>
''' A column of the recordset's current row; NULL reads as DBNull.
''' </summary>
Public Class Field
    Private ReadOnly Satz As Recordset
    Private ReadOnly Spalte As Integer

    Friend Sub New(ByVal Satz As Recordset, ByVal Spalte As Integer)
        Me.Satz = Satz
        Me.Spalte = Spalte
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Satz.Name(Spalte)
        End Get
    End Property

    Public ReadOnly Property Value As Object
        Get
            Return Satz.Wert(Spalte)
        End Get
    End Property
End Class
