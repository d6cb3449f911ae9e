' Displays the data set name of a map item in a dialog that edits nothing. The caller sets
' MapConfig and MapItemConfig before showing it; if either is missing, Load ends the dialog with
' Abort, otherwise OK closes it unchanged.
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps

Namespace Maps
Public Class FormSetupMapItemDataSet

    'VARIABLES: Form 
    Private m_cfgMap As ConfigMap = Nothing
    Private m_cfgMapItem As ConfigMapItemDataSet = Nothing

    Private Sub FormSetupMapItemDataSet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' MapConfig is checked although only the item is read, so both properties are required; on
        ' Abort the text box is left empty.
        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If

        Me.txtDataSet.Text = m_cfgMapItem.DataSetName
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The item is shown read-only, so OK only closes; the caller reads nothing back.
        Me.DialogResult = DialogResult.OK
    End Sub

    'PROPERTIES
    Public Property MapConfig() As ConfigMap
        Get
            Return m_cfgMap
        End Get
        Set(value As ConfigMap)
            m_cfgMap = value
        End Set
    End Property

    Public Property MapItemConfig() As ConfigMapItemDataSet
        Get
            Return m_cfgMapItem
        End Get
        Set(value As ConfigMapItemDataSet)
            m_cfgMapItem = value
        End Set
    End Property

End Class
End Namespace
