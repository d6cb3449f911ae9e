Imports System.Drawing.Printing

Namespace Printing

''' <summary>
''' Prints a document while showing which page is printing. Cancel stops the print after the
''' page being printed. With PrintOnShow the print starts when the dialog shows; with
''' CloseOnEndPrint the dialog closes when the print ends.
''' </summary>
Public Class FormPrintProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Private WithEvents m_document As PrintDocument
    Private m_bPrintOnShow As Boolean
    Private m_bCloseOnEndPrint As Boolean
    ''' <summary>
    ''' Set by Cancel or by closing the form, and read by the PrintPage handler at the start of the
    ''' next page.
    ''' </summary>
    Private m_bCancel As Boolean
    ''' <summary>
    ''' True only while Print runs. DoEvents in the page handler lets clicks run during the print,
    ''' so this flag stops a second print from starting.
    ''' </summary>
    Private m_bPrinting As Boolean
    ''' <summary>
    ''' Counts the PrintPage events of the current print, including the one that cancels it.
    ''' </summary>
    Private m_iPage As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 12)
        Me.lblStatus.Size = New System.Drawing.Size(320, 20)
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 38)
        Me.pbProgress.Size = New System.Drawing.Size(320, 18)
        Me.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(257, 66)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = Core.Strings.PrintingCancel
        '
        'FormPrintProgress
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 101)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPrintProgress"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = Core.Strings.PrintingTitle
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The document to print.</summary>
    Public Property Document As PrintDocument
        Get
            Return m_document
        End Get
        Set(value As PrintDocument)
            m_document = value
        End Set
    End Property

    Public Property PrintOnShow As Boolean
        Get
            Return m_bPrintOnShow
        End Get
        Set(value As Boolean)
            m_bPrintOnShow = value
        End Set
    End Property

    Public Property CloseOnEndPrint As Boolean
        Get
            Return m_bCloseOnEndPrint
        End Get
        Set(value As Boolean)
            m_bCloseOnEndPrint = value
        End Set
    End Property

    ''' <summary>Prints the document; the dialog stays responsive between pages.</summary>
    Public Sub Print()
        If m_document Is Nothing OrElse m_bPrinting Then Exit Sub
        m_bCancel = False
        m_bPrinting = True
        m_iPage = 0
        ' The standard controller prints without the framework's own progress window.
        m_document.PrintController = New StandardPrintController
        Try
            m_document.Print()
        Catch ex As Exception
            ' The error message is shown, and Finally clears the printing flag so the dialog can
            ' close.
            DortaTra.WinForms.MessageBox.Show(ex.Message, DortaTra.WinForms.MessageBoxType.Err)
        Finally
            m_bPrinting = False
        End Try
        ' This runs after the flag is cleared, so FormClosing lets the close go through.
        If m_bCloseOnEndPrint Then Me.Close()
    End Sub

    Private Sub FormPrintProgress_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If m_document IsNot Nothing Then lblStatus.Text = m_document.DocumentName
        ' BeginInvoke queues Print until Shown has finished, so the dialog is drawn before
        ' printing blocks the thread.
        If m_bPrintOnShow Then Me.BeginInvoke(New MethodInvoker(AddressOf Print))
    End Sub

    Private Sub m_document_PrintPage(sender As Object, e As PrintPageEventArgs) Handles m_document.PrintPage
        m_iPage += 1
        If m_bCancel Then
            ' The spreadsheet document raises this event before it draws the page, so cancelling
            ' here stops the print without drawing this page.
            e.Cancel = True
            Exit Sub
        End If
        Dim docSpreadsheet As SpreadsheetPrintDocument = TryCast(m_document, SpreadsheetPrintDocument)
        If docSpreadsheet IsNot Nothing AndAlso docSpreadsheet.AutoUpdateStatus Then
            lblStatus.Text = docSpreadsheet.Status
        Else
            ' Other documents don't report a page total, so "?" stands in its place.
            lblStatus.Text = String.Format(Core.Strings.PrintingProgress, m_iPage, "?")
        End If
        lblStatus.Refresh()
        ' Repaints the label now and runs waiting clicks, so Cancel or a close can set the cancel
        ' flag between pages.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If m_bPrinting Then
            m_bCancel = True
        Else
            Me.Close()
        End If
    End Sub

    Private Sub FormPrintProgress_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing waits for the page being printed; the print is cancelled at the next page.
        If m_bPrinting Then
            m_bCancel = True
            ' A close during printing is refused; it only asks the print to stop at the next page.
            e.Cancel = True
        End If
    End Sub

End Class

End Namespace
