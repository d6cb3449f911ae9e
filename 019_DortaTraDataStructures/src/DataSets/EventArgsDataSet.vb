Namespace DataSets

    ''' <summary>
    ''' Classes to handle the PropertyAccessEvent
    ''' </summary>
    Public Class EventArgsDataSet
        Inherits EventArgs

        Private m_cfgDataSet As ConfigDataSet

        ''' <summary>
        ''' Stores the given ConfigDataSet as passed, including Nothing, and DataSet returns it
        ''' unchanged.
        ''' </summary>
        Public Sub New(cfgDataSet As ConfigDataSet)
            m_cfgDataSet = cfgDataSet
            ' Nothing else to do.
        End Sub

        Public ReadOnly Property DataSet() As ConfigDataSet
          Get
            Return m_cfgDataSet
          End Get
        End Property

    End Class

End Namespace
