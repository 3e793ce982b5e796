' STAND-IN for the Jet OLE DB provider (Provider=Microsoft.Jet.OLEDB.4.0), which Mono lacks:
' System.Data.OleDb throws NotImplementedException there, and the Jet engine cannot be had.
' It holds only what clsDataMngAccess calls. Reading is handed on to Debian's mdbtools:
' Fill runs `mdb-export` on the file and table named by "SELECT * FROM <table>", parses its CSV
' and merges the rows into the DataTable by its primary key, as the real Fill does.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace OleDb

    Public Class OleDbConnection

        Public Property ConnectionString As String

        ''' <summary>
        ''' The file named by "Data Source=" in the connection string.
        ''' </summary>
        Friend ReadOnly Property DataSource As String
            Get
                For Each strPart In ConnectionString.Split(";"c)
                    Dim intEqual = strPart.IndexOf("="c)
                    If intEqual > 0 AndAlso strPart.Substring(0, intEqual).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                        Return strPart.Substring(intEqual + 1).Trim()
                    End If
                Next
                Return ""
            End Get
        End Property

        Public Sub Open()
            If Not File.Exists(DataSource) Then
                Throw New FileNotFoundException("ファイル '" & DataSource & "' が見つかりませんでした。", DataSource)
            End If
        End Sub

        Public Sub Close()
        End Sub

    End Class

    Public Class OleDbDataAdapter

        Private ReadOnly strSelectText As String
        Private ReadOnly objConnection As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            strSelectText = selectCommandText
            objConnection = selectConnection
        End Sub

        ''' <summary>
        ''' Reads every row of the table and merges it into dataTable; returns the row count.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim strTable = strSelectText.Trim().Split(" "c).Last()
            Dim lstRecords = ParseCsv(RunMdbExport(objConnection.DataSource, strTable))
            If lstRecords.Count = 0 Then Return 0

            Dim lstHeader = lstRecords(0)
            For Each strName In lstHeader
                If Not dataTable.Columns.Contains(strName) Then dataTable.Columns.Add(strName)
            Next

            dataTable.BeginLoadData()
            For intRow As Integer = 1 To lstRecords.Count - 1
                Dim objValues(dataTable.Columns.Count - 1) As Object
                For intCol As Integer = 0 To lstHeader.Count - 1
                    objValues(dataTable.Columns(lstHeader(intCol)).Ordinal) = ToValue(lstRecords(intRow)(intCol))
                Next
                dataTable.LoadDataRow(objValues, True)
            Next
            dataTable.EndLoadData()
            Return lstRecords.Count - 1
        End Function

        ''' <summary>
        ''' An empty field is NULL; a date in mdb-export's -T format becomes a DateTime, so that a
        ''' text column gets it in this culture's form, as from the real provider.
        ''' </summary>
        Private Shared Function ToValue(ByVal p_objField As Object) As Object
            Dim strField = CStr(p_objField)
            If strField Is Nothing Then Return DBNull.Value
            Dim dtmValue As DateTime
            If DateTime.TryParseExact(strField, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, dtmValue) Then
                Return dtmValue
            End If
            Return strField
        End Function

        Private Shared Function RunMdbExport(ByVal p_strFile As String, ByVal p_strTable As String) As String
            Dim objStart As New ProcessStartInfo("mdb-export") With {
                .UseShellExecute = False,
                .RedirectStandardOutput = True,
                .RedirectStandardError = True,
                .StandardOutputEncoding = Encoding.UTF8
            }
            objStart.Arguments = "-T ""%Y-%m-%d %H:%M:%S"" """ & p_strFile.Replace("""", "\""") & """ """ & p_strTable & """"
            Using objProcess = Process.Start(objStart)
                Dim strErrorTask = objProcess.StandardError.ReadToEndAsync()
                Dim strOutput = objProcess.StandardOutput.ReadToEnd()
                objProcess.WaitForExit()
                If objProcess.ExitCode <> 0 Then
                    Throw New IOException("mdb-export " & p_strTable & ": " & strErrorTask.Result.Trim())
                End If
                Return strOutput
            End Using
        End Function

        ''' <summary>
        ''' Splits CSV text into records. Quoted fields may hold commas, newlines and doubled
        ''' quotes; an unquoted empty field is Nothing (NULL), a quoted empty one is "".
        ''' </summary>
        Private Shared Function ParseCsv(ByVal p_strText As String) As List(Of List(Of String))
            Dim lstRecords As New List(Of List(Of String))
            Dim lstFields As New List(Of String)
            Dim sbField As New StringBuilder
            Dim blnQuoted = False
            Dim blnInQuotes = False
            Dim i = 0

            Do While i < p_strText.Length
                Dim c = p_strText(i)
                If blnInQuotes Then
                    If c = """"c AndAlso i + 1 < p_strText.Length AndAlso p_strText(i + 1) = """"c Then
                        sbField.Append(""""c)
                        i += 1
                    ElseIf c = """"c Then
                        blnInQuotes = False
                    Else
                        sbField.Append(c)
                    End If
                ElseIf c = """"c Then
                    blnInQuotes = True
                    blnQuoted = True
                ElseIf c = ","c OrElse c = ControlChars.Lf Then
                    lstFields.Add(If(blnQuoted OrElse sbField.Length > 0, sbField.ToString(), Nothing))
                    sbField.Clear()
                    blnQuoted = False
                    If c = ControlChars.Lf Then
                        lstRecords.Add(lstFields)
                        lstFields = New List(Of String)
                    End If
                ElseIf c <> ControlChars.Cr Then
                    sbField.Append(c)
                End If
                i += 1
            Loop
            If lstFields.Count > 0 OrElse sbField.Length > 0 OrElse blnQuoted Then
                lstFields.Add(If(blnQuoted OrElse sbField.Length > 0, sbField.ToString(), Nothing))
                lstRecords.Add(lstFields)
            End If
            Return lstRecords
        End Function

    End Class

End Namespace
