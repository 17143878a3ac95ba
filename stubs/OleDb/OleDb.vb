' Stand-in for the four System.Data.OleDb classes that SeriesFactory.AddPointsFromFile calls,
' with only the members it calls. OLE DB and the Jet provider can't be had here, so a
' connection names an Excel workbook (its Data Source) and a command, SELECT columns FROM
' [sheet$], reads that sheet with ExcelDataReader: the first row holds the column names, and
' each later row gives the named columns' values, DBNull where a cell is empty.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace System.Data.OleDb
    Public Class OleDbConnectionStringBuilder
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal keyword As String) As Object
            Get
                Dim value As Object = Nothing
                m_values.TryGetValue(keyword, value)
                Return value
            End Get
            Set(ByVal value As Object)
                m_values(keyword) = value
            End Set
        End Property

        Public Property Provider() As String
            Get
                Return CStr(Item("Provider"))
            End Get
            Set(ByVal value As String)
                Item("Provider") = value
            End Set
        End Property

        Public Property DataSource() As String
            Get
                Return CStr(Item("Data Source"))
            End Get
            Set(ByVal value As String)
                Item("Data Source") = value
            End Set
        End Property

        ''' <summary>keyword=value pairs joined by ";", a value holding ";" or a blank in quotes.</summary>
        Public Property ConnectionString() As String
            Get
                Return String.Join(";", m_values.Select(Function(p) p.Key & "=" & Quote(CStr(p.Value))))
            End Get
            Set(ByVal value As String)
                m_values.Clear()
                For Each m As Match In Regex.Matches(value, "\s*([^=;]+?)\s*=\s*(""([^""]*)""|[^;]*)")
                    m_values(m.Groups(1).Value) = If(m.Groups(3).Success, m.Groups(3).Value, m.Groups(2).Value.Trim())
                Next
            End Set
        End Property

        Private Shared Function Quote(ByVal value As String) As String
            Return If(value.IndexOfAny(New Char() {";"c, " "c}) >= 0, """" & value & """", value)
        End Function
    End Class

    Public Class OleDbConnection
        Private ReadOnly m_file As String
        Private m_open As Boolean

        Public Sub New(ByVal connectionString As String)
            m_file = New OleDbConnectionStringBuilder With {.ConnectionString = connectionString}.DataSource
        End Sub

        Public Sub Open()
            ' A missing workbook throws FileNotFoundException here, unlike the real connection,
            ' whose provider reports it as an OleDbException.
            If Not File.Exists(m_file) Then Throw New FileNotFoundException("The workbook does not exist.", m_file)
            m_open = True
        End Sub

        Public Sub Close()
            m_open = False
        End Sub

        ''' <summary>The named columns of every row of the sheet, the header row left out.</summary>
        Friend Function ReadSheet(ByVal sheet As String, ByVal columns() As String) As List(Of Object())
            If Not m_open Then Throw New InvalidOperationException("The connection is not open.")
            Dim rows As New List(Of Object())
            Using stream As FileStream = File.Open(m_file, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    While Not String.Equals(reader.Name, sheet, StringComparison.OrdinalIgnoreCase)
                        If Not reader.NextResult() Then Throw New InvalidOperationException("No sheet named " & sheet & ".")
                    End While
                    If Not reader.Read() Then Return rows
                    Dim indexes(columns.Length - 1) As Integer
                    For c As Integer = 0 To columns.Length - 1
                        indexes(c) = -1
                        For i As Integer = 0 To reader.FieldCount - 1
                            If String.Equals(Convert.ToString(reader.GetValue(i)).Trim(), columns(c), StringComparison.OrdinalIgnoreCase) Then indexes(c) = i
                        Next
                        ' A column the sheet lacks throws InvalidOperationException here, where
                        ' the real provider raises an OleDbException.
                        If indexes(c) < 0 Then Throw New InvalidOperationException("No column named " & columns(c) & ".")
                    Next
                    While reader.Read()
                        rows.Add(indexes.Select(Function(i) If(reader.GetValue(i), DBNull.Value)).ToArray())
                    End While
                End Using
            End Using
            Return rows
        End Function
    End Class

    Public Class OleDbCommand
        Private ReadOnly m_sql As String
        Private ReadOnly m_connection As OleDbConnection

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            m_sql = sql
            m_connection = connection
        End Sub

        ''' <summary>Takes SELECT column, column FROM [sheet$].</summary>
        Public Function ExecuteReader() As OleDbDataReader
            Dim m As Match = Regex.Match(m_sql, "^\s*SELECT\s+(.+?)\s+FROM\s+\[([^\]]+)\$\]\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New InvalidOperationException("Only SELECT columns FROM [sheet$] is read.")
            Dim columns() As String = m.Groups(1).Value.Split(","c).Select(Function(c) c.Trim()).ToArray()
            Return New OleDbDataReader(m_connection.ReadSheet(m.Groups(2).Value, columns))
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly m_rows As List(Of Object())
        Private m_index As Integer = -1

        Friend Sub New(ByVal rows As List(Of Object()))
            m_rows = rows
        End Sub

        Public Function Read() As Boolean
            m_index += 1
            Return m_index < m_rows.Count
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            ' Calling GetValue before Read indexes row -1 and throws ArgumentOutOfRangeException,
            ' unlike the real reader, which throws InvalidOperationException.
            Return m_rows(m_index)(ordinal)
        End Function

        Public Sub Close()
            m_index = m_rows.Count
        End Sub
    End Class
End Namespace
