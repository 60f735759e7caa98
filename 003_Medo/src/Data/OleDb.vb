' Shared helpers that wrap OleDb: each one builds a connection, command, reader or adapter from
' SQL text and a connection the caller passes in, or runs a command at once. One more helper
' copies an empty database embedded in the assembly to a new file. The caller owns the connection,
' and the execute helpers need it already open.
Imports System.Data.OleDb
Imports System.IO

Namespace Data
    Public Class OleDb

        Public Shared Function GetOleDbConnection(ByVal ConnectionString As String) As System.Data.OleDb.OleDbConnection
            Return New System.Data.OleDb.OleDbConnection(ConnectionString)
        End Function

        Public Shared Function GetOleDbCommand(ByVal CmdText As String, ByVal Connection As System.Data.OleDb.OleDbConnection) As System.Data.OleDb.OleDbCommand
            Return New System.Data.OleDb.OleDbCommand(CmdText, Connection)
        End Function

        Public Shared Function GetOleDbDataReader(ByVal CmdText As String, ByVal Connection As System.Data.OleDb.OleDbConnection) As System.Data.OleDb.OleDbDataReader
            ' The command is not kept, so only the returned reader holds the result, and the
            ' caller closes it.
            Return New System.Data.OleDb.OleDbCommand(CmdText, Connection).ExecuteReader()
        End Function

        Public Shared Function GetOleDbDataAdapter(ByVal CmdText As String, ByVal Connection As System.Data.OleDb.OleDbConnection) As System.Data.OleDb.OleDbDataAdapter
            ' Only the adapter's select command is set.
            Return New System.Data.OleDb.OleDbDataAdapter(New System.Data.OleDb.OleDbCommand(CmdText, Connection))

        End Function

        Public Shared Sub ExecuteOleDbNonQuery(ByVal CmdText As String, ByVal Connection As System.Data.OleDb.OleDbConnection)
            Dim Com As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdText, Connection)
            Com.ExecuteNonQuery()
            Com = Nothing
        End Sub

        Public Shared Function GetOleDbScalar(ByVal CmdText As String, ByVal Connection As System.Data.OleDb.OleDbConnection) As Object
            Dim Com As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdText, Connection)
            ' ExecuteScalar gives the first column of the first row, or Nothing when the query
            ' returns no rows.
            GetOleDbScalar = Com.ExecuteScalar()
            Com = Nothing
        End Function

        Public Shared Sub CreateEmptyOleDbMDB(ByVal path As String)
            Try
                Dim FileBytes As Byte()
                ' The resource name is the executing assembly's name followed by ".empty.mdb".
                Dim sr As System.IO.Stream = _
                      System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream( _
                      System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + ".empty.mdb")
                ReDim FileBytes(CInt(sr.Length) - 1)
                sr.Read(FileBytes, 0, CInt(sr.Length))
                sr.Close()
                ' CreateNew throws if the file already exists, so an existing file is never
                ' overwritten; the Catch below ends the method without writing anything.
                Dim fs As New System.IO.FileStream(path, System.IO.FileMode.CreateNew)
                fs.Write(FileBytes, 0, FileBytes.Length)
                fs.Close()
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Namespace
