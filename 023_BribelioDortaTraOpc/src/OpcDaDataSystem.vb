Imports System.Globalization




''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemData
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' a structure that defines the data contained by Data Access Items.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Structure OpcDaItemData

    ''' <summary>
    ''' Each public constructor boxes its typed argument and hands it to the private constructor.
    ''' Only Boolean, Integer, Double and String values can therefore be stored, and the descriptor
    ''' is always found from the boxed value's runtime type.
    ''' </summary>
    Public Sub New(bValue As Boolean, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality)
        Me.New(DirectCast(bValue, Object), dtTimeStamp, itemQuality)
    End Sub

    Public Sub New(iValue As Integer, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality)
        Me.New(DirectCast(iValue, Object), dtTimeStamp, itemQuality)
    End Sub

    Public Sub New(dValue As Double, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality)
        Me.New(DirectCast(dValue, Object), dtTimeStamp, itemQuality)
    End Sub

    Public Sub New(sValue As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality)
        Me.New(DirectCast(sValue, Object), dtTimeStamp, itemQuality)
    End Sub

    ''' <summary>
    ''' A Nothing value, for example a Nothing string passed through the String overload, reaches
    ''' GetType here and raises a NullReferenceException. A default instance made with New
    ''' OpcDaItemData() skips this constructor, so its Value and ValueType are both Nothing.
    ''' </summary>
    Private Sub New(objValue As Object, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality)
        Me.m_objValue = objValue
        ' GetBySystemType matches on exact Type equality. The first use of SupportedValueTypes
        ' here also runs its shared constructor, which builds the lookup array.
        m_typeValue = OpcDaItemData.SupportedValueTypes.GetBySystemType(Me.m_objValue.GetType)
        Me.m_dtTimeStamp = dtTimeStamp
        Me.m_itemQuality = itemQuality
    End Sub

    ''' <summary>
    ''' Returns the boxed value. Callers read ValueType, or test the runtime type, before casting
    ''' it.
    ''' </summary>
    Public ReadOnly Property Value() As Object
        Get
            Return Me.m_objValue
        End Get
    End Property

    Public ReadOnly Property ValueType() As OpcDaItemDataValueType
        Get
            Return Me.m_typeValue
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return Me.m_dtTimeStamp
        End Get
    End Property

    Public ReadOnly Property Quality() As OpcDaItemQuality
        Get
            Return Me.m_itemQuality
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Defines a class whose instances define the supported data types.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class SupportedValueTypes
        ''' <summary>
        ''' These four shared fields are what the shared constructor registers by reflection. Adding
        ''' another public shared field whose type derives from OpcDaItemDataValueType registers it
        ''' automatically, with no other change.
        ''' </summary>
        Public Shared ReadOnly [Boolean] As New OpcDaItemDataValueTypeBoolean
        Public Shared ReadOnly [Integer] As New OpcDaItemDataValueTypeInteger
        Public Shared ReadOnly [Double] As New OpcDaItemDataValueTypeDouble
        Public Shared ReadOnly [String] As New OpcDaItemDataValueTypeString
        ''' <summary>
        ''' Filled once by the shared constructor and read by both lookups. Its order follows
        ''' GetFields, which reflection does not promise to keep stable. Order only matters if two
        ''' descriptors share a type string or system type, because the lookups return the first
        ''' match.
        ''' </summary>
        Private Shared s_arrValueTypes() As OpcDaItemDataValueType

        ''' <summary>
        ''' In Visual Basic the shared field initializers run before this body. The four descriptors
        ''' already exist when GetValue(Nothing) reads them. The private array is skipped because
        ''' its type is an array, not a subclass of the descriptor base.
        ''' </summary>
        Shared Sub New()
            Dim arr As New ArrayList
            For Each field As Reflection.FieldInfo In GetType(OpcDaItemData.SupportedValueTypes).GetFields
                If field IsNot Nothing AndAlso field.IsPublic AndAlso field.FieldType.IsSubclassOf(GetType(OpcDaItemDataValueType)) Then
                    arr.Add(field.GetValue(Nothing))
                End If
            Next
            ' With no matching fields, Count - 1 is -1 and ReDim yields a zero-length array, so
            ' the lookups simply return Nothing.
            ReDim s_arrValueTypes(arr.Count - 1)
            arr.CopyTo(s_arrValueTypes)
        End Sub

        ''' <summary>
        ''' The private constructor stops instances from being created. The class is only a holder
        ''' for shared members.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Exposes the registered descriptors for enumeration, such as listing the supported types.
        ''' </summary>
        Public Shared ReadOnly Property Collection() As ICollection
            Get
                Return s_arrValueTypes
            End Get
        End Property
        ''' <summary>
        ''' Matches against TypeString, which is the .NET short type name. Valid keys are therefore
        ''' "Boolean", "Int32", "Double" and "String"; for example, "Integer" finds nothing.
        ''' String.Equals compares ordinally and case-sensitively. A Nothing or unknown key returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function GetByTypeString(sType As String) As OpcDaItemDataValueType

            For Each itemValueType As OpcDaItemDataValueType In s_arrValueTypes
                If Not (itemValueType Is Nothing) AndAlso itemValueType.TypeString.Equals(sType) Then
                    Return itemValueType
                End If
            Next

            Return Nothing

        End Function
        ''' <summary>
        ''' Returns Nothing for any type without a descriptor, for example GetType(Single) or
        ''' GetType(Long).
        ''' </summary>
        Public Shared Function GetBySystemType(type As Type) As OpcDaItemDataValueType

            For Each itemValueType As OpcDaItemDataValueType In s_arrValueTypes
                If Not (itemValueType Is Nothing) AndAlso itemValueType.SystemType.Equals(type) Then
                    Return itemValueType
                End If
            Next

            Return Nothing

        End Function
    End Class

#Region " Implementation "

    ''' <summary>
    ''' These are set only by the private constructor and exposed through read-only properties, so a
    ''' constructed instance does not change afterwards.
    ''' </summary>
    Private m_objValue As Object
    Private m_typeValue As OpcDaItemDataValueType
    Private m_dtTimeStamp As DateTime
    Private m_itemQuality As OpcDaItemQuality

#End Region

End Structure


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemDataValueType
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines how a value type is described.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public MustInherit Class OpcDaItemDataValueType

    ''' <summary>
    ''' Each subclass passes the .NET Type it describes from its own parameterless constructor. That
    ''' Type drives both TypeString and the reverse lookup by system type.
    ''' </summary>
    Protected Sub New(typeValue As Type)
        MyBase.New()
        Me.m_typeValue = typeValue
    End Sub

    ''' <summary>
    ''' Type.Name gives the framework name, not the Visual Basic keyword. For example,
    ''' GetType(Integer).Name is "Int32".
    ''' </summary>
    Public ReadOnly Property TypeString() As String
        Get
            Return Me.m_typeValue.Name
        End Get
    End Property

    Public ReadOnly Property SystemType() As Type
        Get
            Return Me.m_typeValue
        End Get
    End Property

    ''' <summary>
    ''' ToString follows the current culture for numbers. The Integer and Double descriptors
    ''' override this to use the invariant culture. The Boolean and String descriptors keep this
    ''' default, and Boolean gives "True" or "False" in every culture.
    ''' </summary>
    Public Overridable Function CreateInvariantValueString(objValue As Object) As String
        If objValue Is Nothing Then
            Return String.Empty
        Else
            Return objValue.ToString()
        End If
    End Function

    ''' <summary>
    ''' Turns text into a typed OpcDaItemData carrying the given time stamp and quality. Each
    ''' subclass parses in its own way, and parse exceptions reach the caller unchanged.
    ''' </summary>
    Public MustOverride Function CreateData(sValueToParse As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality) As OpcDaItemData

#Region " Implementation "

    Private m_typeValue As Type

#End Region

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemDataValueTypeBoolean
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines boolean values.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Class OpcDaItemDataValueTypeBoolean
    Inherits OpcDaItemDataValueType

    Public Sub New()
        MyBase.New(GetType(Boolean))
    End Sub

    Public Overrides Function CreateData(sValueToParse As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality) As OpcDaItemData
        ' Boolean.Parse accepts "True" or "False" in any letter case, with surrounding white
        ' space. Other text raises FormatException, and Nothing raises ArgumentNullException.
        Return New OpcDaItemData(Boolean.Parse(sValueToParse), dtTimeStamp, itemQuality)
    End Function

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemDataValueTypeInteger
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines integer values.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Class OpcDaItemDataValueTypeInteger
    Inherits OpcDaItemDataValueType

    Public Sub New()
        MyBase.New(GetType(Integer))
    End Sub

    ''' <summary>
    ''' Returns an empty string both for Nothing and for a value of another type. For example, a
    ''' boxed Long 5 gives "" rather than "5".
    ''' </summary>
    Public Overrides Function CreateInvariantValueString(objValue As Object) As String
        If objValue Is Nothing Then
            Return String.Empty
        ElseIf TypeOf (objValue) Is Integer = False Then
            Return String.Empty
        Else
            Return DirectCast(objValue, Integer).ToString(CultureInfo.InvariantCulture())
        End If
    End Function

    Public Overrides Function CreateData(sValueToParse As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality) As OpcDaItemData
        ' Integer.Parse uses the default integer style here, so "-42" parses but "1,000" raises
        ' FormatException. Values outside the Int32 range raise OverflowException. Output from
        ' CreateInvariantValueString parses back to the same number.
        Dim iValue As Integer = Integer.Parse(sValueToParse, CultureInfo.InvariantCulture)
        Return New OpcDaItemData(iValue, dtTimeStamp, itemQuality)
    End Function
End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemDataValueTypeDouble
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines [Double] values.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Class OpcDaItemDataValueTypeDouble
    Inherits OpcDaItemDataValueType

    Public Sub New()
        MyBase.New(GetType(Double))
    End Sub

    Public Overrides Function CreateInvariantValueString(objValue As Object) As String
        If objValue Is Nothing Then
            Return String.Empty
        ElseIf TypeOf (objValue) Is Double = False Then
            Return String.Empty
        Else
            ' The invariant culture always writes "." as the decimal separator. For example, 3.5
            ' becomes "3.5" even where the current culture would write "3,5".
            Return DirectCast(objValue, Double).ToString(CultureInfo.InvariantCulture())
        End If
    End Function

    Public Overrides Function CreateData(sValueToParse As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality) As OpcDaItemData
        ' Invariant parsing reads "." as the decimal point, so text written by
        ' CreateInvariantValueString parses back to the same Double. Malformed text raises
        ' FormatException.
        Dim dValue As Double = Double.Parse(sValueToParse, CultureInfo.InvariantCulture)
        Return New OpcDaItemData(dValue, dtTimeStamp, itemQuality)
    End Function

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemDataValueTypeString
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines string values.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Class OpcDaItemDataValueTypeString
    Inherits OpcDaItemDataValueType

    Public Sub New()
        MyBase.New(GetType(String))
    End Sub

    Public Overrides Function CreateData(sValueToParse As String, dtTimeStamp As DateTime, itemQuality As OpcDaItemQuality) As OpcDaItemData
        ' The text is stored unchanged, with no parsing. A Nothing string fails in the private
        ' constructor when it calls GetType.
        Return New OpcDaItemData(sValueToParse, dtTimeStamp, itemQuality)
    End Function

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Structure	 : OpcDaItemQuality
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' standard DA Item quality codes.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public Structure OpcDaItemQuality

    ''' <summary>
    ''' The mask to apply to read the status bits.
    ''' </summary>
    Public Const StatusMask As Int16 = &HC0S
    ''' <summary>
    ''' The mask to apply to read the substatus bits.
    ''' </summary>
    Public Const SubStatusMask As Int16 = &H3CS

    ''' <summary>
    ''' Any 16-bit value is accepted without checks, so values outside the predefined codes can be
    ''' stored.
    ''' </summary>
    Public Sub New(siQuality As Short)
        Me.m_siQuality = siQuality
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns true if we are in a good state, false otherwise.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function IsGood() As Boolean
        ' Only bits 6 and 7 are compared, and the Good reference value &HC0 equals the mask
        ' itself. For example, LocalOverride &HD8 And &HC0 gives &HC0, so it is good. Status bits
        ' &H80 match none of the three tests, so IsGood, IsBad and IsUncertain all return False
        ' for it.
        Return ((StatusMask And Me.m_siQuality) = OpcDaItemQualities.Good.NonSpecific.ToInt16)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns true if we are in a bad state, false otherwise.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function IsBad() As Boolean
        ' Bad means both status bits are clear. For example, LastKnownValue &H14 And &HC0 gives 0,
        ' so it is bad.
        Return ((StatusMask And Me.m_siQuality) = OpcDaItemQualities.Bad.NonSpecific.ToInt16)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns true if we are in a uncertain state, false otherwise.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function IsUncertain() As Boolean
        ' Uncertain means the status bits equal &H40. For example, SubNormal &H58 And &HC0 gives
        ' &H40.
        Return ((StatusMask And Me.m_siQuality) = OpcDaItemQualities.Uncertain.NonSpecific.ToInt16)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the quality value as an [Int16] value.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function ToInt16() As Short
        Return Me.m_siQuality
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compares the underlying 16-bit quality values.
    ''' </summary>
    ''' <param name="itemQuality">The item quality to compare against.</param>
    ''' -----------------------------------------------------------------------------
    Public Overloads Function Equals(itemQuality As OpcDaItemQuality) As Boolean
        ' All 16 bits are compared, substatus included. Bad.NonSpecific and Bad.NotConnected share
        ' the bad status but are not equal.
        Return (Me.m_siQuality = itemQuality.m_siQuality)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Only a boxed OpcDaItemQuality can compare equal. A boxed Short with the same bits, such
        ' as CShort(&HC0), returns False.
        If Not (obj Is Nothing) AndAlso TypeOf (obj) Is OpcDaItemQuality Then
            Return Equals(DirectCast(obj, OpcDaItemQuality))
        Else
            Return False
        End If
    End Function


#Region " Implementation "

    ''' <summary>
    ''' Defaults to 0 in a default instance, which is the same value as Bad.NonSpecific, so IsBad is
    ''' True for it.
    ''' </summary>
    Private m_siQuality As Short

#End Region

End Structure


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcDaItemQualities
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' defines standard DA Item quality values.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class OpcDaItemQualities

    ''' <summary>
    ''' The private constructor stops instances from being created. The class only groups the nested
    ''' code tables.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Defines the good DA Item quality codes.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class Good
        ''' <summary>
        ''' NonSpecific &amp;HC0 also serves as the reference value for IsGood. LocalOverride keeps
        ''' status &amp;HC0 and adds substatus &amp;H18, since &amp;HD8 And &amp;H3C gives &amp;H18.
        ''' </summary>
        Public Shared ReadOnly NonSpecific As New OpcDaItemQuality(&HC0S)
        Public Shared ReadOnly LocalOverride As New OpcDaItemQuality(&HD8S)
        Private Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Defines the bad DA Item quality codes.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class Bad
        ''' <summary>
        ''' Every Bad code leaves bits 6 and 7 clear, so IsBad holds for each. The codes step by 4
        ''' because the substatus field starts at bit 2, as SubStatusMask &amp;H3C shows.
        ''' </summary>
        Public Shared ReadOnly NonSpecific As New OpcDaItemQuality(&H0S)
        Public Shared ReadOnly ConfigurationError As New OpcDaItemQuality(&H4S)
        Public Shared ReadOnly NotConnected As New OpcDaItemQuality(&H8S)
        Public Shared ReadOnly DeviceFailure As New OpcDaItemQuality(&HCS)
        Public Shared ReadOnly SensorFailure As New OpcDaItemQuality(&H10S)
        Public Shared ReadOnly LastKnownValue As New OpcDaItemQuality(&H14S)
        Public Shared ReadOnly CommunicationFailure As New OpcDaItemQuality(&H18S)
        Public Shared ReadOnly OutOfService As New OpcDaItemQuality(&H1CS)
        Public Shared ReadOnly WaitingForInitialData As New OpcDaItemQuality(&H20S)
        Private Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Defines the uncertain DA Item quality codes.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class Uncertain
        ''' <summary>
        ''' Every Uncertain code has status &amp;H40. For example, &amp;H54 splits into status
        ''' &amp;H40 and substatus &amp;H14.
        ''' </summary>
        Public Shared ReadOnly NonSpecific As New OpcDaItemQuality(&H40S)
        Public Shared ReadOnly LastUsableValue As New OpcDaItemQuality(&H44S)
        Public Shared ReadOnly SensorNotAccurate As New OpcDaItemQuality(&H50S)
        Public Shared ReadOnly EngineeringUnitsExceeded As New OpcDaItemQuality(&H54S)
        Public Shared ReadOnly SubNormal As New OpcDaItemQuality(&H58S)
        Private Sub New()
            MyBase.New()
        End Sub
    End Class

End Class
