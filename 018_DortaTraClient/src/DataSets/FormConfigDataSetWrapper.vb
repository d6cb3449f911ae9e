' Wraps a ConfigDataSet so it can be listed and sorted in the UI: ToString shows the data set's
' Name, and CompareTo hands ordering to the wrapped ConfigDataSet's own comparison.
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database
Imports DortaTra.Database.Extensions

Namespace DataSets
Public Class FormConfigDataSetWrapper
    Implements IComparable


    Private ReadOnly m_configDataSet As ConfigDataSet

    Public Sub New(ByVal configDataSet As ConfigDataSet)
        m_configDataSet = configDataSet
    End Sub

    Public ReadOnly Property ConfigDataSet() As ConfigDataSet
        Get
            Return (m_configDataSet)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.ConfigDataSet.Name
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Returning 1 places this wrapper after Nothing or any object that is not a wrapper.
        If obj Is Nothing Then
            Return (1)
        End If

        If (TypeOf obj Is FormConfigDataSetWrapper) = False Then
            Return (1)
        End If

        ' The ordering between two wrappers is exactly the ordering of their data sets.
        Return (ConfigDataSet.CompareTo(CType(obj, FormConfigDataSetWrapper).ConfigDataSet))
    End Function
End Class
End Namespace
