Imports System.Drawing.Printing

Namespace Printing

''' <summary>
''' Shows the pages of a document as they will print. Page Setup changes the document's page
''' settings (the caller copies them back to its sheet afterwards); Print prints the document
''' through the progress dialog.
''' </summary>
Public Class FormPrintPreviewSpreadsheet
    Inherits System.Windows.Forms.Form

    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPageSetup As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboZoom As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblPage As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctlPreview As System.Windows.Forms.PrintPreviewControl
    Friend WithEvents dlgPageSetup As System.Windows.Forms.PageSetupDialog

    ''' <summary>
    ''' Stays Nothing until Document is set; Print and Page Setup do nothing while it is Nothing.
    ''' </summary>
    Private m_document As PrintDocument

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.btnPrint = New System.Windows.Forms.ToolStripButton()
        Me.btnPageSetup = New System.Windows.Forms.ToolStripButton()
        Me.cboZoom = New System.Windows.Forms.ToolStripComboBox()
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton()
        Me.lblPage = New System.Windows.Forms.ToolStripLabel()
        Me.btnNext = New System.Windows.Forms.ToolStripButton()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.ctlPreview = New System.Windows.Forms.PrintPreviewControl()
        Me.dlgPageSetup = New System.Windows.Forms.PageSetupDialog()
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPrint, Me.btnPageSetup, Me.cboZoom, Me.btnPrevious, Me.lblPage, Me.btnNext, Me.btnClose})
        '
        'btnPrint
        '
        Me.btnPrint.Text = Core.Strings.PrintPreviewPrint
        '
        'btnPageSetup
        '
        Me.btnPageSetup.Text = Core.Strings.PrintPreviewPageSetup
        '
        'cboZoom
        '
        Me.cboZoom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboZoom.Items.AddRange(New Object() {"25%", "50%", "75%", "100%", "150%", "200%"})
        '
        'btnPrevious
        '
        Me.btnPrevious.Text = "<"
        '
        'btnNext
        '
        Me.btnNext.Text = ">"
        '
        'btnClose
        '
        Me.btnClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnClose.Text = Core.Strings.PrintPreviewClose
        '
        'ctlPreview
        '
        Me.ctlPreview.AutoZoom = True
        Me.ctlPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPreview.UseAntiAlias = True
        '
        'FormPrintPreviewSpreadsheet
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.ctlPreview)
        Me.Controls.Add(Me.tsMain)
        Me.MinimizeBox = False
        Me.Name = "FormPrintPreviewSpreadsheet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = Core.Strings.PrintPreviewTitle
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>The document to preview.</summary>
    Public Property Document As PrintDocument
        Get
            Return m_document
        End Get
        Set(value As PrintDocument)
            m_document = value
            ' The preview control and the page setup dialog get this same document, so page
            ' settings changed in the dialog show in the next preview and go into the print.
            value.PrintController = New StandardPrintController()
            ctlPreview.Document = value
            dlgPageSetup.Document = value
        End Set
    End Property

    Private ReadOnly Property PageCount As Integer
        Get
            ' A spreadsheet document works out its page count from the current page settings each
            ' time this is read; any other document counts as one page, which leaves both arrow
            ' buttons disabled.
            If TypeOf m_document Is SpreadsheetPrintDocument Then Return DirectCast(m_document, SpreadsheetPrintDocument).PageCount
            Return 1
        End Get
    End Property

    Private Sub UpdatePage()
        ' An empty sheet has no pages, so the count is kept at least 1 and it shows "1 of 1". If
        ' page setup cuts the pages from 5 to 3 while StartPage is 4, the next line moves
        ' StartPage back to 2.
        Dim iCount As Integer = System.Math.Max(1, PageCount)
        If ctlPreview.StartPage >= iCount Then ctlPreview.StartPage = iCount - 1
        lblPage.Text = String.Format(Core.Strings.PrintingPageNumber, ctlPreview.StartPage + 1, iCount)
        btnPrevious.Enabled = ctlPreview.StartPage > 0
        btnNext.Enabled = ctlPreview.StartPage < iCount - 1
    End Sub

    Private Sub FormPrintPreviewSpreadsheet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_document IsNot Nothing Then Me.Text = Core.Strings.PrintPreviewTitle & " - " & m_document.DocumentName
        UpdatePage()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        If m_document Is Nothing Then Exit Sub
        ' AllowCurrentPage offers the current-page range, which the spreadsheet document prints as
        ' the page that holds its remembered top-left cell.
        Using dlgPrint As New System.Windows.Forms.PrintDialog With {.Document = m_document, .AllowSomePages = True, .AllowCurrentPage = True, .UseEXDialog = True}
            If dlgPrint.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                ' The progress dialog starts printing as soon as it shows and closes itself when
                ' the print ends.
                Using frmProgress As New FormPrintProgress With {.Document = m_document, .PrintOnShow = True, .CloseOnEndPrint = True}
                    frmProgress.ShowDialog(Me)
                End Using
                ' The preview closes only after a print the user confirmed; cancelling the print
                ' dialog leaves it open.
                Me.Close()
            End If
        End Using
    End Sub

    Private Sub btnPageSetup_Click(sender As Object, e As EventArgs) Handles btnPageSetup.Click
        If m_document Is Nothing Then Exit Sub
        If dlgPageSetup.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ' The pages are rendered again with the new settings, and UpdatePage then recounts
            ' them and clamps the page shown.
            ctlPreview.InvalidatePreview()
            UpdatePage()
        End If
    End Sub

    Private Sub cboZoom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboZoom.SelectedIndexChanged
        ' Items read as "NN%", so "150%" becomes 150 and then a zoom of 1.5. Setting Zoom turns
        ' the control's AutoZoom off.
        Dim strZoom As String = CStr(cboZoom.SelectedItem).TrimEnd("%"c)
        ctlPreview.Zoom = CDbl(strZoom) / 100.0
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        If ctlPreview.StartPage > 0 Then ctlPreview.StartPage -= 1
        UpdatePage()
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ' There is no upper bound check here: the button is disabled on the last page, and
        ' UpdatePage clamps StartPage.
        ctlPreview.StartPage += 1
        UpdatePage()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class

End Namespace
