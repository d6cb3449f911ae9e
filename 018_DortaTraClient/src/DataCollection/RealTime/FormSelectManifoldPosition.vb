' A dialog that lets the user choose a manifold position from a combo box, with one entry per
' image in PositionImageList. The caller sets PositionImageList and, if wanted, SelectedPosition
' before showing it. OK stores the chosen 1-based position back into SelectedPosition.
Imports DortaTra.WinForms

Namespace DataCollection.RealTime
Public Class FormSelectManifoldPosition

    '------------------------------------------------------------------------
    Private Sub FormSelectManifoldPosition_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim iItem As Bribelio.WinForms.ImageComboBoxItem
        Dim sItem As String

        cmbPosition.BeginUpdate()
        cmbPosition.Items.Clear()
        cmbPosition.ImageList = m_ilstPositions

        ' With no image list the combo stays empty, and OK can only show the selection error.
        If m_ilstPositions IsNot Nothing Then

            For i As Integer = 1 To m_ilstPositions.Images.Count

                sItem = "Position {0}"
                sItem = String.Format(sItem, i.ToString("00"))
                ' Labels and positions are 1-based while image indexes are 0-based. For example,
                ' with three images the entries are Position 01 to 03, and a SelectedPosition of 2
                ' preselects index 1.
                iItem = New Bribelio.WinForms.ImageComboBoxItem(sItem, i - 1)

                If iItem IsNot Nothing Then
                    ' The Tag holds the 1-based position that btnOK_Click reads back.
                    iItem.Tag = i
                    cmbPosition.Items.Add(iItem)

                    If m_iPosition = i Then
                        cmbPosition.SelectedIndex = i - 1
                    End If
                End If
            Next
        End If

        cmbPosition.EndUpdate()

    End Sub

    '------------------------------------------------------------------------
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open until a position is chosen (btnOK carries no DialogResult:
        ' Mono would close on it).
        Me.DialogResult = Windows.Forms.DialogResult.None
        Dim iItem As Bribelio.WinForms.ImageComboBoxItem

        If cmbPosition.SelectedItem Is Nothing Then

            cmbPosition.Focus()
            MessageBox.Show(DortaTra.Core.Strings.ErrorRTDriverPleaseSelectManifoldPosition, MessageBoxType.Exclamation)

            Exit Sub
        End If

        iItem = cmbPosition.SelectedItem
        ' The position comes from the item's Tag rather than SelectedIndex.
        m_iPosition = DirectCast(iItem.Tag, Integer)

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Defaults to 1, so the first entry is preselected unless the caller sets another position.
    ''' </summary>
    Private m_iPosition As Integer = 1
    Public Property SelectedPosition As Integer
        Get
            Return m_iPosition
        End Get
        Set(value As Integer)
            m_iPosition = value
        End Set
    End Property

    Private m_ilstPositions As ImageList = Nothing
    Public Property PositionImageList As ImageList
        Get
            Return m_ilstPositions
        End Get
        Set(value As ImageList)
            m_ilstPositions = value
        End Set
    End Property
End Class
End Namespace
