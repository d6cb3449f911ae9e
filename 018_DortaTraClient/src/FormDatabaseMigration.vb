Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.IO
Imports DortaTra.Database.Database

''' <summary>
''' Copies an Access database (main .mdb or archive .dat) into a new SQLite database made from
''' empty_main.db3: the main database becomes main.db3 beside the program, an archive the SQLite
''' path DatabaseServices.GetSQLitePath gives for it. Every table the two have in common is copied
''' row by row, by the columns they share. DialogResult is OK when all tables were copied.
''' Reading the Access file needs the Jet OLE DB provider.
''' </summary>
Public Class FormDatabaseMigration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The source path is used both to open the Access file and, for an archive, to derive the
    ''' destination path.
    ''' </summary>
    Private m_sSourcePath As String
    Private m_bIsArchive As Boolean

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents prgTables As System.Windows.Forms.ProgressBar

    ''' <summary>
    ''' The constructor only builds the two controls; the conversion does not start until the form
    ''' is shown.
    ''' </summary>
    Public Sub New(ByVal sSourcePath As String, ByVal bIsArchive As Boolean)
        m_sSourcePath = sSourcePath
        m_bIsArchive = bIsArchive

        Me.lblStatus = New System.Windows.Forms.Label()
        Me.prgTables = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        Me.lblStatus.Location = New System.Drawing.Point(12, 12)
        Me.lblStatus.Size = New System.Drawing.Size(360, 20)
        Me.lblStatus.Text = "Converting the database..."
        Me.prgTables.Location = New System.Drawing.Point(12, 40)
        Me.prgTables.Size = New System.Drawing.Size(360, 20)
        Me.ClientSize = New System.Drawing.Size(384, 72)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.prgTables)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.Name = "FormDatabaseMigration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Conversion"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The SQLite file written.</summary>
    Public ReadOnly Property DestinationPath As String
        Get
            If m_bIsArchive Then
                Return DatabaseServices.GetSQLitePath(m_sSourcePath)
            End If
            Return Path.Combine(Application.StartupPath, "main.db3")
        End Get
    End Property

    ''' <summary>
    ''' Refresh paints the dialog before Migrate blocks the UI thread, which is also why Migrate
    ''' refreshes the status label itself. Any exception is logged and gives Abort, so the caller
    ''' learns the outcome from DialogResult alone.
    ''' </summary>
    Private Sub FormDatabaseMigration_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Me.Refresh()
        Try
            Migrate()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
            Me.DialogResult = DialogResult.Abort
        End Try
    End Sub

    Private Sub Migrate()
        Dim sDestPath As String = Me.DestinationPath
        ' The overwrite flag replaces any file already at the destination with the empty template,
        ' so a repeated run starts from empty tables.
        File.Copy(Path.Combine(Application.StartupPath, "empty_main.db3"), sDestPath, True)

        Using cnSource As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_sSourcePath)
            Using cnDest As New SQLiteConnection("Data Source=" & sDestPath)
                cnSource.Open()
                cnDest.Open()

                Dim lstTables As New List(Of String)
                ' The fourth restriction value limits the schema rows to the type "TABLE", so
                ' views and Jet's system tables are not copied.
                For Each row As DataRow In cnSource.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Rows
                    lstTables.Add(CStr(row("TABLE_NAME")))
                Next
                ' Math.Max keeps Maximum at 1 or more when the source has no tables; with 5 tables
                ' Maximum is 5, and the bar is full after the fifth copy.
                prgTables.Maximum = Math.Max(lstTables.Count, 1)

                For Each sTable As String In lstTables
                    lblStatus.Text = sTable
                    lblStatus.Refresh()
                    CopyTable(cnSource, cnDest, sTable)
                    prgTables.Value += 1
                Next
            End Using
        End Using
    End Sub

    Private Shared Sub CopyTable(ByVal cnSource As OleDbConnection, ByVal cnDest As SQLiteConnection, ByVal sTable As String)
        ' Columns of the table in the new database; a table it lacks is skipped.
        Dim lstDestColumns As New List(Of String)
        Using cmd As New SQLiteCommand("PRAGMA table_info([" & sTable & "])", cnDest)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                Do While rdr.Read()
                    lstDestColumns.Add(CStr(rdr("name")))
                Loop
            End Using
        End Using
        If lstDestColumns.Count = 0 Then
            Return
        End If

        Using cmdSource As New OleDbCommand("SELECT * FROM [" & sTable & "]", cnSource)
            Using rdr As OleDbDataReader = cmdSource.ExecuteReader()
                Dim lstColumns As New List(Of String)
                For i As Integer = 0 To rdr.FieldCount - 1
                    ' The match ignores case but keeps the Access spelling, so a source column
                    ' "UserID" matches a destination column "userid".
                    If lstDestColumns.Exists(Function(s) String.Equals(s, rdr.GetName(i), StringComparison.OrdinalIgnoreCase)) Then
                        lstColumns.Add(rdr.GetName(i))
                    End If
                Next
                If lstColumns.Count = 0 Then
                    Return
                End If

                ' For shared columns A and B of table T, this gives "INSERT INTO [T] ([A], [B])
                ' VALUES (@p0, @p1)".
                Dim sInsert As String = "INSERT INTO [" & sTable & "] ([" & String.Join("], [", lstColumns) & "]) VALUES (" &
                    String.Join(", ", lstColumns.Select(Function(s, i) "@p" & i)) & ")"

                ' Each table is copied in its own transaction. If an insert throws, the
                ' transaction is disposed without Commit, so none of that table's rows stay, and
                ' the exception reaches the Shown handler as Abort.
                Using trans As SQLiteTransaction = cnDest.BeginTransaction()
                    Using cmdInsert As New SQLiteCommand(sInsert, cnDest, trans)
                        Do While rdr.Read()
                            cmdInsert.Parameters.Clear()
                            For i As Integer = 0 To lstColumns.Count - 1
                                ' The parameters are rebuilt for each row, and every value is read
                                ' by column name from the current source row.
                                cmdInsert.Parameters.AddWithValue("@p" & i, rdr(lstColumns(i)))
                            Next
                            cmdInsert.ExecuteNonQuery()
                        Loop
                    End Using
                    trans.Commit()
                End Using
            End Using
        End Using
    End Sub

End Class
