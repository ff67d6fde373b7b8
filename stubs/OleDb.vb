' Stand-in for the Jet OLE DB provider, which only Windows has. It is compiled only where the
' build is not on Windows, and holds just the members that dbMain calls. The .mdb file is read
' through the MDBTools ODBC driver (Debian's odbc-mdbtools, with unixodbc).

Namespace Global.System.Data.OleDb

    Public Class OleDbConnectionStringBuilder
        Inherits Common.DbConnectionStringBuilder
    End Class

    Public Class OleDbConnection
        Private odbcConn As New Odbc.OdbcConnection()

        Public Property ConnectionString As String

        Public ReadOnly Property State As ConnectionState
            Get
                Return odbcConn.State
            End Get
        End Property

        Friend ReadOnly Property Connection As Odbc.OdbcConnection
            Get
                Return odbcConn
            End Get
        End Property

        ' The .mdb file is the Data Source; the driver takes it as DBQ.
        Public Sub Open()
            Dim oleDbBuilder As New Common.DbConnectionStringBuilder()
            Dim odbcBuilder As New Odbc.OdbcConnectionStringBuilder()
            oleDbBuilder.ConnectionString = ConnectionString
            odbcBuilder.Driver = "MDBTools"
            odbcBuilder("DBQ") = oleDbBuilder("Data Source")
            odbcConn.ConnectionString = odbcBuilder.ConnectionString
            odbcConn.Open()
        End Sub

        Public Sub Close()
            odbcConn.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private selectCommand As Odbc.OdbcCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            selectCommand = New Odbc.OdbcCommand(selectCommandText, selectConnection.Connection)
        End Sub

        ' The driver cannot tell whether more results follow, so the rows are read one by one
        ' instead of through OdbcDataAdapter.Fill.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim table As New DataTable(srcTable)
            Using reader As Odbc.OdbcDataReader = selectCommand.ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    table.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                Next
                Dim values(reader.FieldCount - 1) As Object
                While reader.Read()
                    reader.GetValues(values)
                    table.Rows.Add(values)
                End While
            End Using
            dataSet.Tables.Add(table)
            Return table.Rows.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            selectCommand.Dispose()
        End Sub
    End Class

End Namespace
