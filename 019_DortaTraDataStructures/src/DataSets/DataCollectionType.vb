Imports System.Runtime.CompilerServices
Imports DortaTra.Core

Namespace DataSets
''' <summary>String constants that define Instrument String Type</summary>
Public Class DataCollectionTypeStrings

    ''' <summary>Undefined data collection type</summary>
    Public Const None As String = ""

    ''' <summary>Post collection downloaded data collection</summary>
    Public Const Downloaded As String = "Downloaded"

    ''' <summary>Real-time continuous data collection</summary>
    Public Const Continuous As String = "Continuous"

    ''' <summary>Literally want a no Public constructor.</summary>
    Private Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>A data type of data</summary>
Public Structure DataCollectionType

#Region "Traditional Fields Public Properties"
    ''' <summary>
    ''' A default instance of the structure skips the constructor and leaves this Nothing, and Name,
    ''' GetHashCode and Equals then treat it as None.
    ''' </summary>
    Private m_sType As String
#End Region

#Region "Constructor & Destructor"
    ''' <summary>Structure constructor, requires the data collection type</summary>
    ''' <param name="sType">the type of data collection</param>
    Public Sub New(ByVal sType As String)
        ' Null is stored as the None string and surrounding spaces are trimmed, so " Continuous "
        ' equals Continuous.
        If sType Is Nothing Then
            sType = DataCollectionTypeStrings.None
        End If
        m_sType = sType.Trim()
    End Sub
#End Region

#Region "Equality"
    ''' <summary>String type</summary>
    Public ReadOnly Property TypeString() As String
        Get
            Return m_sType
        End Get
    End Property

    ''' <summary>Convert to a string</summary>
    ''' <returns>String representation</returns>
    Public Overrides Function ToString() As String
        ' Delegates to Name, so ToString throws for any type string other than the three
        ' constants.
        Return Me.Name
    End Function

    ''' <summary>Get localized name of data collection type</summary>
    Public ReadOnly Property Name() As String
        Get

            ' Matching is ordinal and case sensitive, so "downloaded" is not Downloaded and falls
            ' through to the exception below.
            If String.IsNullOrEmpty(m_sType) OrElse m_sType.Equals(DataCollectionTypeStrings.None) = True Then Return Core.Strings.DataCollectionTypeNone
            If m_sType.Equals(DataCollectionTypeStrings.Downloaded) = True Then Return Core.Strings.DataCollectionTypeDownloaded
            If m_sType.Equals(DataCollectionTypeStrings.Continuous) = True Then Return Core.Strings.DataCollectionTypeContinuous

            Dim strError As String = "DataCollectionType '" & m_sType & "' does not have a localized name."
            Throw New System.NotImplementedException(strError)

        End Get
    End Property

    ''' <summary>Hash when put into collections</summary>
    ''' <returns>A unique hash code for this item</returns>
    Public Overrides Function GetHashCode() As Integer
        ' Built from the same string that Equals compares, so equal types always hash equally.
        Return If(m_sType, String.Empty).GetHashCode
    End Function

    ''' <summary>Determine if two object are equal</summary>
    ''' <param name="typeCollection">The object to test for equality</param>
    Public Overloads Function Equals(ByVal typeCollection As DataCollectionType) As Boolean
        Return String.Equals(If(m_sType, String.Empty), If(typeCollection.m_sType, String.Empty))
    End Function

    ''' <summary>Determine if two object are equal</summary>
    ''' <param name="obj">The object to test for equality</param>
    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        ' Only a boxed DataCollectionType can be equal; a plain string with the same text gives
        ' False.
        If TypeOf obj Is DataCollectionType Then
            Return Equals(DirectCast(obj, DataCollectionType))
        Else
            Return False
        End If
    End Function

    ''' <summary>Determine if two objects are unequal</summary>
    ''' <param name="typeCollection">The object to test for inequality</param>
    Public Function NotEquals(ByVal typeCollection As DataCollectionType) As Boolean
        Return Not Me.Equals(typeCollection)
    End Function

#End Region

End Structure

''' <summary>A set of data types</summary>
Public Class DataCollectionTypes

    ''' <summary>Undefined data collection type</summary>
    Public Shared ReadOnly None As New DataCollectionType(DataCollectionTypeStrings.None)

    ''' <summary>Post collection downloaded data collection</summary>
    Public Shared ReadOnly Downloaded As New DataCollectionType(DataCollectionTypeStrings.Downloaded)

    ''' <summary>Real-time continuous data collection</summary>
    Public Shared ReadOnly Continuous As New DataCollectionType(DataCollectionTypeStrings.Continuous)

    ''' <summary>Literally want a no Public constructor.</summary>
    Private Sub New()
        ' No instance can be made outside this class; only the shared fields are used.
        MyBase.New()
    End Sub


End Class

End Namespace
