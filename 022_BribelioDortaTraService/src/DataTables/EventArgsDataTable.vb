' Wraps one ConfigDataTable, read back through DataTable, as arguments for the data table
' services' added, modified and removed events.
Namespace DataTables
#Region "Event Arguments"

Public Class EventArgsDataTable
    Inherits EventArgs
    Private m_cfgTable As ConfigDataTable
    Public Sub New(ByVal cfg As ConfigDataTable)
        MyBase.New()
        m_cfgTable = cfg
    End Sub
    Public ReadOnly Property DataTable() As ConfigDataTable
        Get
            Return m_cfgTable
        End Get
    End Property
End Class

#End Region
End Namespace
