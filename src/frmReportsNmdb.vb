' Copies one report's definition from a source SQL Server database to a destination, which is
' either an .mdb file opened through the Jet OLE DB provider or another database on the same
' server. setConnectionParam must run before the form loads, because Load, GetDataSet and the SQL
' destination all build their connection strings from the fields it sets. Load fills the report
' list from refreports. btnProcess_Click then works through refreports, refreports_data,
' RefReports_Filters and RefReports_Sorts in that order: for each it reads source rows with
' GetDataSet, deletes the matching destination rows and re-inserts each row as literal SQL built
' by GetInsertsStmt and FixSQLField. The dbSQL and dbMDB radio buttons choose the destination.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common

Public Class frmReportsNmdb

    ''' <summary>
    ''' Source connection string, built in Load from the fields set by setConnectionParam.
    ''' </summary>
    Dim ConnectString As String
    Dim Stmt As String
    Dim sqlConn As SqlClient.SqlConnection
    Dim cmdReports As New SqlClient.SqlCommand
    ''' <summary>
    ''' Form-level so that the Finally block in Load can reach the reader opened inside the Try.
    ''' </summary>
    Dim Reader As SqlDataReader
    ''' <summary>
    ''' Server and login are shared by the source and the SQL destination; the destination differs
    ''' only in the database name taken from txtDB.
    ''' </summary>
    Dim ServerName As String
    Dim DBname As String
    Dim UserId As String
    Dim Password As String
    Dim rptSelected As String
    ''' <summary>
    ''' Grows by one slot per row read in Load; it stays Nothing when refreports returns no rows or
    ''' the read fails before the first row.
    ''' </summary>
    Dim arrRptList() As String
    ''' <summary>
    ''' Holds a path only briefly: btnBrowse clears it after filling the text box, and
    ''' btnProcess_Click reads it back from txtmdbname.
    ''' </summary>
    Dim mdbFile As String

    ''' <summary>
    ''' Stores the values without checking them; it has to be called before the form is shown,
    ''' because Load connects straight away.
    ''' </summary>
    Public Sub setConnectionParam(ByVal server As String, _
                                     ByVal db As String, _
                                     ByVal user As String, _
                                     ByVal pwd As String)
        'Subroutines for set connection parameters
        ServerName = server
        DBname = db
        UserId = user
        Password = pwd
    End Sub

    ''' <summary>
    ''' End stops the whole application, so closing this form ends the program rather than returning
    ''' to a previous screen.
    ''' </summary>
    Private Sub frmReportsNmdb_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    Private Sub frmReportsNmdb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim tmpString As String
        Stmt = "select ReportText from refreports"
        ' Uses a SQL login with explicit credentials; GetDataSet and btnProcess_Click build the
        ' same string pattern, so a change to its format has to be made in all three places.
        ConnectString = "Server=" + ServerName + "; User Id=" + UserId + ";Password=" + Password + ";Database=" + DBname + ";Trusted_Connection=False;"
        'Populate list
        Try
            sqlConn = New SqlClient.SqlConnection(ConnectString)
            cmdReports = New SqlClient.SqlCommand(Stmt, sqlConn)
            sqlConn.Open()
            Reader = cmdReports.ExecuteReader()
            ' i starts at 0 and each row extends the array by one with ReDim Preserve, so three
            ' rows fill indices 0, 1 and 2.
            While Reader.Read()
                ' Item returns an Object that is implicitly converted to String; a NULL ReportText
                ' cannot be converted and sends control to the Catch.
                tmpString = Reader.Item("ReportText")
                'Set array dimensions
                ReDim Preserve arrRptList(i)
                arrRptList.SetValue(tmpString, i)
                tmpString = ""
                i = i + 1
            End While
            ' The Finally closes again inside its own empty Catch, so a Reader that was never
            ' created because Open failed raises nothing there.
            Reader.Close()
            sqlConn.Close()
        Catch
            MsgBox("Error occured! Please exit and retry. Also please ensure the values entered in the previous screen are correct")
            ' Blocks a transfer when the report list could not be read.
            Me.btnProcess.Enabled = False
        Finally
            Try
                Reader.Close()
                sqlConn.Close()
            Catch
            End Try
        End Try
        ' Runs even after an error, so the combo shows any rows read before the failure, or
        ' nothing.
        Me.cmbReportName.DataSource = arrRptList
    End Sub

    ''' <summary>
    ''' Only an OK result writes the chosen path to txtmdbname; Cancel leaves the existing text as
    ''' it was.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        'Open file dilaog box to select the destination *.mdb file
        Dim fileDialog As New OpenFileDialog

        ' "." is resolved against the process's current working directory.
        fileDialog.InitialDirectory = "."
        fileDialog.Filter = "MS Access Files (*.mdb)|*.mdb|All files (*.*)|*.*"
        fileDialog.FilterIndex = 1
        fileDialog.RestoreDirectory = True
        Dim result As DialogResult = fileDialog.ShowDialog()
        'Get the file name and put it into the text box
        Select Case result
            Case DialogResult.OK
                    mdbFile = fileDialog.FileName()
                    Me.txtmdbname.Text = mdbFile
                    mdbFile = ""
            Case DialogResult.Cancel
        End Select
        fileDialog.Dispose()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        'Exit Application
        Me.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Clears only the report and file fields; the radio buttons and txtDB keep their values.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        'Reset all fields
        Me.cmbReportName.Text = "Select Report"
        Me.txtmdbname.Text = ""
    End Sub

    Private Sub btnProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcess.Click

        'Check if either data base name or mdb file is entered.
        Dim validflag As Integer
        ' validflag starts at 0 and becomes 1 when the chosen destination's name box is empty;
        ' with neither radio checked it stays 0 and the SQL branch below is taken.
        If Me.dbSQL.Checked = True Then
            If Me.txtDB.Text = "" Then
                validflag = 1
            End If
        End If
        If Me.dbMDB.Checked = True Then
            If Me.txtmdbname.Text = "" Then
                validflag = 1
            End If
        End If

        If validflag = 1 Then
            MsgBox("Please provide a database name.")
            Exit Sub
        Else

            'Get selected Report name 
            rptSelected = Me.cmbReportName.SelectedItem
            ' Doubling single quotes keeps the name a single literal, so Q1's Sales becomes Q1''s
            ' Sales; rptQuoted is reused in every select and delete below.
            Dim rptQuoted As String = Replace(rptSelected, "'", "''")
            ' rtrim lets a stored value with trailing spaces, such as 'Sales   ', match the
            ' selected 'Sales'.
            Stmt = "select * from refreports where rtrim(ReportText) = '" + rptQuoted + "'"

            Dim l_dsData As DataSet
            l_dsData = New DataSet
            Try
                ' GetDataSet always reads from the source database DBname, never from the
                ' destination.
                l_dsData = GetDataSet(Stmt)
            Catch ex As Exception
                MsgBox("Error occured! Please exit and retry" + vbCrLf + ex.Message)
                Exit Sub
            End Try

            Stmt = ""

            'Get destination mdb file
            Dim conn As DbConnection
            ' conn is typed as DbConnection so one variable serves both destinations, but each
            ' command below must still be created as the matching OleDbCommand or SqlCommand.
            If dbMDB.Checked = True Then
                mdbFile = Me.txtmdbname.Text
                conn = _
                    New OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source= " & mdbFile)
            Else
                ' Same server and credentials as the source; only the database name comes from
                ' txtDB.
                Dim ConstrSQL As String = "Server=" + ServerName + "; User Id=" + UserId + ";Password=" + Password + ";Database=" + Me.txtDB.Text + ";Trusted_Connection=False;"
                conn = _
         New SqlConnection(ConstrSQL)
            End If


            Dim sql As String
            Dim cmdData As DbCommand

            'make sure we can open the connection
            sql = "delete from refreports where rtrim(ReportText) = '" + rptQuoted + "'"

            Try
                ' A failed open only shows a message and execution carries on, so the first
                ' ExecuteNonQuery then throws and the outer Catch reports it.
                conn.Open()
            Catch
                MsgBox("Error occured! Please ensure the correct path and the .mdb file are selected")
            End Try

            'build delete Report string and delete report data. 
            'Delete data before report to avoid foreign key violations since ReportSource is foriegn key in both tables.
            Try

                If dbMDB.Checked = True Then
                    cmdData = New OleDbCommand(sql, conn)
                Else
                    cmdData = New SqlCommand(sql, conn)
                End If
                ' The parent refreports row is deleted and re-inserted before any child table is
                ' touched.
                cmdData.ExecuteNonQuery()
                sql = ""

                'build insert Report string and insert record data.

                Dim tbl As DataTable
                Dim row As DataRow

                ' Loop thru Tables collection.
                For Each tbl In l_dsData.Tables
                    ' Fill names its table "Table", and GetInsertsStmt uses TableName as the
                    ' INSERT target, so the table has to be renamed before the rows are processed.
                    tbl.TableName = "RefReports"
                    ' Each row becomes one INSERT executed on its own; nothing here groups them in
                    ' a transaction, so a failure part way leaves the earlier deletes and inserts
                    ' in place.
                    For Each row In tbl.Rows
                        'get insert statement
                        sql = GetInsertsStmt(tbl, row)
                        'execute statement
                        If dbMDB.Checked = True Then
                            cmdData = New OleDbCommand(sql, conn)
                        Else
                            cmdData = New SqlCommand(sql, conn)
                        End If
                        cmdData.ExecuteNonQuery()
                        sql = ""
                    Next 'row
                Next 'tbl

                'Continue the same process for child tables

                'Get Data for Refrepor_data table
                Stmt = "SELECT RD.* FROM REFREPORTS_DATA RD, REFREPORTS R WHERE R.REPORTSOURCE = RD.REPORTSOURCE AND R.REPORTTEXT = '" + rptQuoted + "'"

                ' Child rows are found by joining the source refreports on REPORTSOURCE with an
                ' exact ReportText match.
                l_dsData = GetDataSet(Stmt)

                'Delete data for all OO Reports data
                sql = "delete from refreports_data from refreports_data inner join REFREPORTS on REFREPORTS.REPORTSOURCE = refreports_data.REPORTSOURCE where REFREPORTS.REPORTTEXT = '" + rptQuoted + "'"

                ' The join in this delete finds destination rows through the refreports row
                ' inserted just above, so this step must come after that insert.
                If dbMDB.Checked = True Then
                    cmdData = New OleDbCommand(sql, conn)
                Else
                    cmdData = New SqlCommand(sql, conn)
                End If
                cmdData.ExecuteNonQuery()
                sql = ""

                ' Loop thru Tables collection.
                For Each tbl In l_dsData.Tables
                    tbl.TableName = "RefReports_Data"
                    For Each row In tbl.Rows
                        'get insert statement
                        sql = GetInsertsStmt(tbl, row)
                        'execute statement
                        If dbMDB.Checked = True Then
                            cmdData = New OleDbCommand(sql, conn)
                        Else
                            cmdData = New SqlCommand(sql, conn)
                        End If
                        cmdData.ExecuteNonQuery()
                        sql = ""
                    Next 'row
                Next 'tbl

                'Now get data for reports_filters
                Stmt = "SELECT * FROM REFREPORTS_FILTERS WHERE RPTDATAREPORTNAME = '" + rptQuoted + "'"
                ' Filters and sorts are keyed directly by report name in RPTDATAREPORTNAME rather
                ' than by REPORTSOURCE.
                l_dsData = GetDataSet(Stmt)

                'Delete report Filter data for reports to be updated
                sql = "delete from RefReports_Filters WHERE RPTDATAREPORTNAME = '" + rptQuoted + "'"

                If dbMDB.Checked = True Then
                    cmdData = New OleDbCommand(sql, conn)
                Else
                    cmdData = New SqlCommand(sql, conn)
                End If
                cmdData.ExecuteNonQuery()
                sql = ""


                ' Loop thru Tables collection.
                For Each tbl In l_dsData.Tables
                    tbl.TableName = "RefReports_Filters"
                    For Each row In tbl.Rows
                        'get insert statement
                        sql = GetInsertsStmt(tbl, row)
                        'execute statement
                        If dbMDB.Checked = True Then
                            cmdData = New OleDbCommand(sql, conn)
                        Else
                            cmdData = New SqlCommand(sql, conn)
                        End If
                        cmdData.ExecuteNonQuery()
                        sql = ""
                    Next 'row
                Next 'tbl

                'Finally data for refreports_sort
                Stmt = "SELECT * FROM REFREPORTS_SORTS WHERE RPTDATAREPORTNAME = '" + rptQuoted + "'"
                l_dsData = GetDataSet(Stmt)

                'Delete report Sorts data for reports to be updated
                sql = "delete from RefReports_Sorts where RPTDATAREPORTNAME = '" + rptQuoted + "'"

                If dbMDB.Checked = True Then
                    cmdData = New OleDbCommand(sql, conn)
                Else
                    cmdData = New SqlCommand(sql, conn)
                End If
                cmdData.ExecuteNonQuery()
                sql = ""

                ' Loop thru Tables collection.
                For Each tbl In l_dsData.Tables
                    tbl.TableName = "RefReports_Sorts"
                    For Each row In tbl.Rows
                        'get insert statement
                        sql = GetInsertsStmt(tbl, row)
                        'execute statement
                        If dbMDB.Checked = True Then
                            cmdData = New OleDbCommand(sql, conn)
                        Else
                            cmdData = New SqlCommand(sql, conn)
                        End If
                        cmdData.ExecuteNonQuery()
                        sql = ""
                    Next 'row
                Next 'tbl

                ' Reached only when every statement in the Try has succeeded.
                MsgBox("Data Transferred Successfully")

            Catch ex As Exception
                MsgBox("Error occured! Please ensure that the tables exist in the .mdb file and retry" + vbCrLf + ex.Message)
            End Try

            ' sqlConn is the connection from Load, which is already closed by now; closing a
            ' closed SqlConnection has no effect.
            sqlConn.Close()
            conn.Close()

        End If
    End Sub

    ''' <summary>
    ''' Builds one INSERT for a row. With columns ReportSource and ReportText and values 5 and
    ''' Sales, the output is "INSERT INTO [RefReports] ([ReportSource], [ReportText]) &lt;tab&gt;
    ''' VALUES (5, 'Sales') ".
    ''' </summary>
    Public Function GetInsertsStmt(ByVal dtTable As DataTable, ByVal drow As DataRow) As String
        
        'Create Insert Statment to be executed
        Dim col As DataColumn
        Dim sColumns As System.Text.StringBuilder
        Dim sVals As System.Text.StringBuilder
        Dim sInsert As System.Text.StringBuilder
        Dim tempstr As String

        ' The target table name is whatever the caller set on TableName.
        Dim strTableName As String = dtTable.TableName
        sColumns = New System.Text.StringBuilder(String.Empty)
        sVals = New System.Text.StringBuilder(String.Empty)
        sInsert = New System.Text.StringBuilder(String.Empty)

        ' Columns come in DataTable order, which follows the source SELECT, and values are
        ' appended in the same pass, so each value lines up with its column; the brackets allow
        ' names with spaces or reserved words.
        For Each col In dtTable.Columns
            ' The first column gets no separator because the builder is still empty at that point.
            If sColumns.ToString <> String.Empty Then
                sColumns.Append(", ")
            End If
            sColumns.Append("[" & col.ColumnName & "]")
            If sVals.ToString <> String.Empty Then
                sVals.Append(", ")
            End If
            sVals.Append(Me.FixSQLField(col, drow))
        Next

        tempstr = String.Format("INSERT INTO [{0}] ({1}) ", strTableName, sColumns.ToString)
        sInsert.Append(tempstr)
        ' The tab only separates the two clauses as whitespace.
        sInsert.Append(vbTab)
        tempstr = String.Format(" VALUES ({0}) ", sVals.ToString)
        sInsert.Append(tempstr)

        Return sInsert.ToString
    End Function

    ''' <summary>
    ''' Picks the literal form from the column's .NET type name, and every branch returns "NULL" for
    ''' a DBNull value; the result is returned through the function name.
    ''' </summary>
    Public Function FixSQLField(ByVal drcol As System.Data.DataColumn, ByVal dr As DataRow) As String

        Dim strType As String = String.Empty
        Dim strOut As String
        Dim dtTmp As Date

        'What is the type?
        strType = drcol.DataType.ToString
        
        'Handle some basic types
        Select Case strType.Trim.ToLower
            Case "system.boolean"
                If IsDBNull(dr(drcol.ColumnName)) Then
                    FixSQLField = "NULL"
                Else
                    ' Access *wants* a 1 or a 0 in Boolean.
                    If CBool(dr(drcol.ColumnName)) = True Then
                        FixSQLField = "1"
                    Else
                        FixSQLField = "0"
                    End If
                End If

            Case "system.string"
                If IsDBNull(dr(drcol.ColumnName)) Then
                    FixSQLField = "NULL"
                Else
                    ' A value of It's becomes 'It''s'.
                    FixSQLField = String.Format("'{0}'", QuoteSQLString(dr(drcol.ColumnName)))
                End If

            Case "system.datetime"
                'dt format must be as below.
                strOut = QuoteSQLString(dr(drcol.ColumnName))
                If IsDBNull(dr(drcol.ColumnName)) Then
                    FixSQLField = "NULL"
                Else
                    ' The value goes through text in the current culture and is parsed back, then
                    ' written between # delimiters as yyyy-MM-dd HH:mm:ss, so fractional seconds
                    ' are dropped.
                    If IsDateTime(strOut) Then
                        dtTmp = Date.Parse(strOut)
                        FixSQLField = String.Format("#{0}#", dtTmp.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
                    Else
                        ' Text that does not parse becomes NULL instead of raising an error.
                        FixSQLField = "NULL"
                    End If
                End If

            Case Else
                If IsDBNull(dr(drcol.ColumnName)) Then
                    FixSQLField = "NULL"
                Else
                    ' Numbers and other types go in unquoted, rendered in the invariant culture so
                    ' a decimal point is always a point.
                    FixSQLField = Convert.ToString(dr(drcol.ColumnName), Globalization.CultureInfo.InvariantCulture)
                End If

        End Select

    End Function

    Public Function QuoteSQLString(ByVal ostr As Object) As String
        ' Converts any object with ToString and then doubles each single quote, so a'b becomes
        ' a''b.
        QuoteSQLString = ostr.ToString.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with the current culture and turns any exception into False.
    ''' </summary>
    Public Function IsDateTime(ByVal sDateTime As String) As Boolean

        Dim dt As Date
        Dim blnOut As Boolean = False

        Try
            dt = Date.Parse(sDateTime)
            blnOut = True
        Catch
            blnOut = False
        End Try
        Return blnOut

    End Function

    ''' <summary>
    ''' Opens a new connection to the source database DBname on each call and returns every result
    ''' set of sql as tables in one DataSet.
    ''' </summary>
    Function GetDataSet(ByVal sql As String) As DataSet

        Dim sqlCmd As SqlCommand
        Dim sqlcns As New SqlConnection
        
        sqlcns.ConnectionString = "Server=" + ServerName + "; User Id=" + UserId + ";Password=" + Password + ";Database=" + DBname + ";Trusted_Connection=False;"

        Try
            ' A failed open only shows a message; Fill then tries to open the closed connection
            ' itself, and that error goes to the caller.
            sqlcns.Open()
        Catch
            MsgBox("Error occured! Please exit and retry. Also please ensure the values entered in the previous screen are correct")
        End Try

        sqlCmd = New SqlCommand
        sqlCmd.Connection = sqlcns
        sqlCmd.CommandType = CommandType.Text
        sqlCmd.CommandText = sql

        Dim sqlDa As New SqlDataAdapter(sqlCmd)
        Dim ds As New DataSet

        Try
            ' Errors from Fill go to the caller, so a failed read is not taken for an empty result.
            sqlDa.Fill(ds)
        Finally
            ' Runs even when Fill throws, so the connection is released on both paths.
            sqlcns.Close()
        End Try

        ' The first result table is named "Table", so callers rename it before building inserts.
        Return ds
    End Function

    Private Sub cmbReportName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbReportName.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs both when dbSQL is checked and when it is cleared, so the Else branch enables the .mdb
    ''' inputs whenever dbSQL is cleared.
    ''' </summary>
    Private Sub dbSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dbSQL.CheckedChanged
        'Enable all controls for database name
        If Me.dbSQL.Checked = True Then
            Me.txtDB.Enabled = True

            'disable all that are not required for MDB
            Me.txtmdbname.Enabled = False
            Me.btnBrowse.Enabled = False
        Else
            'Disable database controls
            Me.txtDB.Enabled = False

            'enabel all that are required for MDB
            Me.txtmdbname.Enabled = True
            Me.btnBrowse.Enabled = True
        End If
    End Sub
End Class
