Imports System.Runtime.CompilerServices
Imports DortaTra.Core

Namespace DataSets
''' <summary>A normal precision LXI data value</summary>
Public Structure DataPoint

#Region "Traditional Fields Public Properties"
    ''' <summary>
    ''' All three fields are set only in the constructor, so a DataPoint never changes once made.
    ''' </summary>
    Private m_dValue As Double
    Private m_dtTimeStamp As DateTime
    Private m_statusData As Status
#End Region

#Region "Constructor & Destructor"
    ''' <summary>Class constructor</summary>
    ''' <param name="dValue">The data value</param>
    ''' <param name="dtTimeStamp">The time stamp</param>
    ''' <param name="statusData">The status bit when measured</param>
    Public Sub New(ByVal dValue As Double, ByVal dtTimeStamp As DateTime, ByVal statusData As Status)
        ' Nothing is checked here; DataSet.Add is what refuses a time stamp equal to
        ' Date.MinValue, which is also the time stamp of a default DataPoint.
        m_dValue = dValue
        m_dtTimeStamp = dtTimeStamp
        m_statusData = statusData
    End Sub
#End Region

#Region "Read-only Properties"

    ''' <summary>The data value</summary>
    Public ReadOnly Property Value() As Double
        Get
            Return m_dValue
        End Get
    End Property

    ''' <summary>The time stamp for data value</summary>
    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return m_dtTimeStamp
        End Get
    End Property

    ''' <summary>The data status when the data was measured</summary>
    Public ReadOnly Property Status() As Status
        Get
            Return m_statusData
        End Get
    End Property
#End Region

End Structure
End Namespace
