Imports System.Windows.Forms
Imports DortaTra.DataStructures.Alarming

Namespace Alarming

    ''' <summary> This class implements the UI for displaying alarm ack history. 
    ''' </summary>
    Public Class FormAlarmAckHistory
        Private m_ackHistory As AlarmAckHistory = Nothing

        Private Sub FormAlarmAckHistory_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            'If the history is null, then get outta here
            If (m_ackHistory Is Nothing) Then
                ' Abort set during Load closes the dialog before it is shown.
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            'For unknown reasons the ISO format on a Spanish userspec for short dates is flaky!
            'The code below is a way around the problem.
            Dim sFormat As String = Application.CurrentCulture.DateTimeFormat.ShortDatePattern          'should be "d/M/yyyy" in Spain
            sFormat = sFormat & " HH:mm:ss"                                                             '"d/M/yyyy HH:mm:ss" in Spain
            ' Suspends redrawing while the rows are added. No exit lies between this and
            ' EndUpdate.
            lstHistory.BeginUpdate()

            Dim listItem As ListViewItem
            Dim ack As AlarmAck

            ' Lists every acknowledgement in collection order, including the current one; null
            ' entries are skipped. Each row keeps its AlarmAck in Tag.
            For Each ack In m_ackHistory
                If (Not ack Is Nothing) Then
                    listItem = New ListViewItem(ack.EnteredOn.ToString(sFormat))
                    If (Not listItem Is Nothing) Then
                        listItem.Tag = ack
                        listItem.SubItems.Add(ack.EnteredBy)
                        listItem.SubItems.Add(ack.Message)
                        lstHistory.Items.Add(listItem)
                    End If
                End If
            Next

            'Select (and focus) the first item in the list box
            If (lstHistory.Items.Count > 0) Then
                ' Focus and selection start at the first row. HideSelection is off, so the
                ' highlight shows even without focus.
                lstHistory.Items(0).Focused = True
                lstHistory.Items(0).Selected = True
            End If
            lstHistory.EndUpdate()

        End Sub

        Public Property AckHistory() As AlarmAckHistory
            Get
                Return m_ackHistory
            End Get
            Set(ByVal Value As AlarmAckHistory)
                m_ackHistory = Value
            End Set
        End Property

    End Class
End Namespace
