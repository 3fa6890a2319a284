' Stand-in for System.Data.OleDb with the Microsoft Jet 4.0 provider (OleDbConnection, OleDbCommand,
' OleDbDataAdapter, OleDbCommandBuilder). Jet is not available here and Mono's OleDb is not
' implemented, so each database is kept in the file that "Data Source=" names, as a DataSet
' written with its inline schema (DataSet.WriteXml with XmlWriteMode.WriteSchema). Only the one
' statement the program uses is understood: SELECT * FROM <table> ORDER BY <column>.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Holds the connection string and the database file it names. There is nothing to open or
    ''' close: every Fill and Update reads the file again.
    ''' </summary>
    Friend Class OleDbConnection
        Friend ReadOnly ConnectionString As String
        Friend ReadOnly DataSource As String

        Friend Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
            Dim m As Match = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            DataSource = m.Groups(1).Value.Trim
        End Sub

        ''' <summary>
        ''' Reads the whole database file. Throws when the file is missing or is not a database
        ''' written by this stand-in.
        ''' </summary>
        Friend Function Read_Database() As DataSet
            If Not File.Exists(DataSource) Then Throw New FileNotFoundException("Could not find file '" & DataSource & "'.", DataSource)
            Dim db As New DataSet
            db.ReadXml(DataSource, XmlReadMode.ReadSchema)
            If db.Tables.Count = 0 Then Throw New InvalidDataException("Unrecognized database format '" & DataSource & "'.")
            Return db
        End Function

        Friend Sub Write_Database(ByVal db As DataSet)
            ' Written beside the target first and then moved over it, so a failure never leaves a
            ' half-written database.
            Dim TempPath As String = DataSource & ".tmp"
            db.WriteXml(TempPath, XmlWriteMode.WriteSchema)
            If File.Exists(DataSource) Then File.Delete(DataSource)
            File.Move(TempPath, DataSource)
        End Sub
    End Class

    Friend Class OleDbCommand
        Friend CommandText As String
        Friend Connection As OleDbConnection

        Friend Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub

        ''' <summary>
        ''' Returns the table and ORDER BY column of the one statement understood, and refuses any
        ''' other text.
        ''' </summary>
        Friend Sub Parse(ByRef TableName As String, ByRef OrderBy As String)
            Dim m As Match = Regex.Match(CommandText, "^\s*SELECT\s+\*\s+FROM\s+(\w+)\s+ORDER\s+BY\s+(\w+)\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("Statement not supported: " & CommandText)
            TableName = m.Groups(1).Value
            OrderBy = m.Groups(2).Value
        End Sub
    End Class

    Friend Class OleDbDataAdapter
        Friend SelectCommand As OleDbCommand
        Friend MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add

        ''' <summary>
        ''' Loads the rows of the SELECT's table into DataSet table SrcTable, ordered by the ORDER BY
        ''' column, and accepts them. A table not yet in the DataSet is created with the file's
        ''' columns, with the primary key under AddWithKey. A key column stored as auto-increment
        ''' goes on counting from the highest loaded value.
        ''' </summary>
        Friend Function Fill(ByVal ds As DataSet, ByVal SrcTable As String) As Integer
            Dim TableName As String = "", OrderBy As String = ""
            SelectCommand.Parse(TableName, OrderBy)
            Dim Source As DataTable = SelectCommand.Connection.Read_Database().Tables(TableName)
            If Source Is Nothing Then Throw New InvalidOperationException("Table '" & TableName & "' not found in " & SelectCommand.Connection.DataSource)
            If Not Source.Columns.Contains(OrderBy) Then Throw New InvalidOperationException("Column '" & OrderBy & "' not found in " & TableName)

            Dim Target As DataTable = ds.Tables(SrcTable)
            If Target Is Nothing Then
                Target = Source.Clone()
                Target.TableName = SrcTable
                If MissingSchemaAction <> MissingSchemaAction.AddWithKey Then Target.PrimaryKey = Nothing
                ds.Tables.Add(Target)
            End If

            Dim Rows() As DataRow = Source.Select("", OrderBy & " ASC")
            Target.BeginLoadData()
            For Each dr As DataRow In Rows
                Target.LoadDataRow(dr.ItemArray, True)
            Next
            Target.EndLoadData()

            For Each dc As DataColumn In Target.PrimaryKey
                If dc.AutoIncrement Then
                    Dim obj As Object = Target.Compute("Max(" & dc.ColumnName & ")", "")
                    dc.AutoIncrementStep = 1
                    dc.AutoIncrementSeed = If(IsDBNull(obj), 1, CLng(obj) + 1)
                End If
            Next
            Return Rows.Length
        End Function

        ''' <summary>
        ''' Writes the added, changed and deleted rows of DataSet table SrcTable into the file's table
        ''' of the same name, keeps the other tables as they are, and accepts the changes.
        ''' </summary>
        Friend Function Update(ByVal ds As DataSet, ByVal SrcTable As String) As Integer
            Dim TableName As String = "", OrderBy As String = ""
            SelectCommand.Parse(TableName, OrderBy)
            Dim Conn As OleDbConnection = SelectCommand.Connection
            Dim db As DataSet = Conn.Read_Database()
            Dim Store As DataTable = db.Tables(TableName)
            Dim Changed As DataTable = ds.Tables(SrcTable)
            If Store Is Nothing OrElse Changed Is Nothing Then Throw New InvalidOperationException("Table '" & TableName & "' not found")

            Dim Key() As DataColumn = Changed.PrimaryKey
            If Key.Length = 0 Then Throw New InvalidOperationException("Dynamic SQL generation is not supported against a SelectCommand that does not return any key column information.")
            Dim Count As Integer = 0
            ' Deletions first, so an added row may reuse the key of a deleted one.
            For Each State As DataRowState In {DataRowState.Deleted, DataRowState.Modified, DataRowState.Added}
                For Each dr As DataRow In Changed.Rows
                    If dr.RowState <> State Then Continue For
                    Dim Version As DataRowVersion = If(State = DataRowState.Added, DataRowVersion.Current, DataRowVersion.Original)
                    Dim KeyValues(Key.Length - 1) As Object
                    For k As Integer = 0 To Key.Length - 1
                        KeyValues(k) = dr(Key(k), Version)
                    Next
                    Dim Stored As DataRow = Store.Rows.Find(KeyValues)
                    Select Case State
                        Case DataRowState.Deleted
                            If Stored IsNot Nothing Then Stored.Delete()
                        Case Else
                            Dim IsNew As Boolean = (Stored Is Nothing)
                            If IsNew Then Stored = Store.NewRow()
                            For Each dc As DataColumn In Changed.Columns
                                If Store.Columns.Contains(dc.ColumnName) Then Stored(dc.ColumnName) = dr(dc)
                            Next
                            If IsNew Then Store.Rows.Add(Stored)
                    End Select
                    Count += 1
                Next
            Next
            Store.AcceptChanges()
            Conn.Write_Database(db)
            Changed.AcceptChanges()
            Return Count
        End Function
    End Class

    ''' <summary>
    ''' Jet needed it to derive the INSERT, UPDATE and DELETE commands; the stand-in's Update writes
    ''' the rows itself, so the builder has nothing to do.
    ''' </summary>
    Friend Class OleDbCommandBuilder
        Friend Sub New(ByVal Adapter As OleDbDataAdapter)
        End Sub
    End Class

End Namespace
