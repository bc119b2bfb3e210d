Module mdPublicDim


    Public sPfadIni As String
    Public sDateiIni As String
    ''' <summary>
    ''' Created through the ADODB ProgID when the module is first used, so a missing ADO
    ''' registration fails here, before any connect call.
    ''' </summary>
    Public DbE As ADODB.Connection = CreateObject("ADODB.Connection")
    ''' <summary>
    ''' Unlike DbE, this stays Nothing until other code assigns a connection.
    ''' </summary>
    Public Db As ADODB.Connection
    ''' <summary>
    ''' Both recordsets are shared by all callers, and ADO raises an error when an open recordset is
    ''' opened again.
    ''' </summary>
    Public Rcs As ADODB.Recordset = CreateObject("ADODB.Recordset")
    Public Rcs1 As ADODB.Recordset = CreateObject("ADODB.Recordset")
    Public fld As ADODB.Field
    Public fld1 As ADODB.Field
    Public fld2 As ADODB.Field
    Public fld3 As ADODB.Field
    Public fld4 As ADODB.Field
    Public fld5 As ADODB.Field
    Public fld6 As ADODB.Field
    Public WertFld234 As Integer


    Public Npr As Integer = 400 'Anzahl Projekte
    Public Ny As Integer = 99 'Anzahl Jahre
    Public Npos As Integer = 50 'Anzahl Positionen GB
    Public Nkv As Integer = 20 'Anzahl Positionen KV
    Public sAnzahlFld As Integer
    Public sAnzahlFld1 As Integer
    Public sAnzahlFld2 As Integer
    Public dbConnected As String
    Public Str0 As String
    Public sI As Integer
    Public Nzeil As Integer
    Public NzeilFld As Integer 'Anzahl Zeilen pro recordset
    Public sNzeil As Integer 'Anzahl Zeilen pro recordset
    Public sNzeilFld As Integer 'Anzahl Zeilen pro recordset
    Public sNzeil1 As Integer 'Anzahl Zeilen pro recordset
    Public sNzeil1Fld As Integer 'Anzahl Zeilen pro recordset
    Public sNzeil2Fld As Integer 'Anzahl Zeilen pro recordset

    Public ADb As String
    Public Ber As String
    Public Erro As String
    Public I As Integer
    Public I1 As Integer
    Public I2 As Integer
    Public Ih As Double
    Public I0 As Integer
    Public J As Integer
    Public J1 As Integer
    Public J2 As Integer
    Public JJ As Integer
    Public J0 As Integer
    Public T As Integer
    Public T1 As Integer
    Public T2 As Integer
    Public TT As Integer
    Public L1 As String
    Public L0 As String
    Public L01 As String
    Public L02 As String
    Public L03 As String
    Public Lanz As Integer
    Public L1x As String
    Public L3 As Integer
    Public L2 As String
    Public LNr As Integer
    Public LN As Integer
    Public Da As String

    'Für REB
    Public PfadEin As String
    Public PfadVB21003 As String        'PfadVB21003
    Public PfadVB21033 As String        'PfadVB21033
    Public DA54E As String
    Public DA54OF As String

    'Für GB-Verknüpfung
    Public einStringNr As String
    Public einStringName As String
    Public einStringBereich As String

    Public bIndi As Boolean        'Variable für Zahlenverarbeitung in DBIndi
    Public bBoolean As Boolean      'Variable für Indivisulisierung aud Nein gesetzt wird
    ''' <summary>
    ''' Upper bound 50 gives 51 slots, indices 0 to 50.
    ''' </summary>
    Public sIndi(50) As String
    Public sIndiSz As String
    Public sRb As String
    ''' <summary>
    ''' Nothing until ReDim or Split fills it, so check it before indexing.
    ''' </summary>
    Public sFaktor() As String
    Public bFaktor As Boolean           'Für Faktoren
    Public bNoData As Boolean           'Für Datensatz ohne Daten


    'Rechts und Links mit Zahlen
    Public Function myLeft(ByVal mStr As String, ByVal mLenght As Integer) As String
        ' Returns the whole string when mLenght exceeds it, an empty string for Nothing, and
        ' throws ArgumentException for a negative length.
        myLeft = Left(mStr, mLenght)
    End Function
    ''' <summary>
    ''' Same rules as myLeft, counted from the end of the string.
    ''' </summary>
    Public Function myRight(ByVal mStr As String, ByVal mLenght As Integer) As String
        myRight = Right(mStr, mLenght)
    End Function
End Module
