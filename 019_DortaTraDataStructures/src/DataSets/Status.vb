' Wraps a status bitmask attached to a data value. It offers bit tests, a display colour chosen by
' bit priority, and a message set built on first use. Copy keeps only those bits that
' DataType.StatusApplies accepts for a given channel type.
Imports System.Drawing
Imports Bribelio.Core.Collections
Imports DortaTra.Core

Namespace DataSets

    <Serializable()> _
    Public Structure Status

        Private m_iStatus As StatusBits
        ''' <summary>
        ''' Not serialized, so after deserialization the field is Nothing and the message set is
        ''' rebuilt on first access.
        ''' </summary>
        <NonSerialized()>
        Private m_colErrorMessages As ReadOnlyStringSet

        ''' <summary>
        ''' The byte is cast straight to StatusBits; bits outside the named flags stay in the value.
        ''' </summary>
        Public Sub New(byStatusBits As Byte)
            Me.New(CType(byStatusBits, StatusBits))
        End Sub

        Public Sub New(iStatus As StatusBits)
            m_iStatus = iStatus
            m_colErrorMessages = Nothing
        End Sub

        Public ReadOnly Property Value() As StatusBits
            Get
                Return m_iStatus
            End Get
        End Property

        ''' <summary>
        ''' Built and cached on first call. Because Status is a structure, the cache lands only in
        ''' the instance the getter runs on; calling it on a temporary copy rebuilds the set each
        ''' time. Messages are added in the order bad flow, laser, sampler, overflow, service.
        ''' Threshold bits make IsBad true but add no message, so the set can be empty while IsBad
        ''' is true.
        ''' </summary>
        Public ReadOnly Property BadStatusMessages() As ReadOnlyStringSet
            Get
                If (m_colErrorMessages Is Nothing) Then
                    Dim colErrorMessages = New StringSet()

                    If (Me.IsBad()) Then
                        If (Me.IsBadFlowSet()) Then colErrorMessages.Add(Core.Strings.DataStatusBadFlow)
                        If (Me.IsBadLaserSet()) Then colErrorMessages.Add(Core.Strings.DataStatusBadLaser)
                        If (Me.IsBadSamplerSet()) Then colErrorMessages.Add(Core.Strings.DataStatusBadSampler)
                        If (Me.IsOverflowSet()) Then colErrorMessages.Add(Core.Strings.DataStatusOverflow)
                        If (Me.IsServiceSet()) Then colErrorMessages.Add(Core.Strings.DataStatusInstrumentService)
                    End If

                    m_colErrorMessages = New ReadOnlyStringSet(colErrorMessages)
                End If
                Return m_colErrorMessages
            End Get
        End Property

        ''' <summary>
        ''' Good only when no bit at all is set, threshold bits included.
        ''' </summary>
        Public Function IsGood() As Boolean
            Return (m_iStatus = 0)
        End Function

        Public Function IsBad() As Boolean
            Return (Not Me.IsGood())
        End Function

        Public Function IsBadLaserSet() As Boolean
            ' The masked value is non-zero exactly when the bit is set, and VB converts that
            ' integer to True; every bit test below works the same way.
            If (m_iStatus And StatusBits.BadLaser) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsBadFlowSet() As Boolean
            If (m_iStatus And StatusBits.BadFlow) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsOverflowSet() As Boolean
            If (m_iStatus And StatusBits.Overflow) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsServiceSet() As Boolean
            If (m_iStatus And StatusBits.Service) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsThresholdHighSet() As Boolean
            If (m_iStatus And StatusBits.ThresholdHigh) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsThresholdLowSet() As Boolean
            If (m_iStatus And StatusBits.ThresholdLow) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' True when either threshold bit is set; Color uses this for red.
        ''' </summary>
        Public Function IsThresholdSet() As Boolean
            If (Me.IsThresholdHighSet() OrElse Me.IsThresholdLowSet()) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsBadSamplerSet() As Boolean
            If (m_iStatus And StatusBits.BadSampler) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Picks the colour by priority, highest first. Service or BadLaser gives magenta, BadFlow
        ''' or BadSampler gives blue, Overflow gives orange and a threshold bit gives red. For
        ''' example, BadFlow plus Overflow gives blue. A value with none of these bits, including 0,
        ''' gives black.
        ''' </summary>
        Public ReadOnly Property Color() As Color
            Get
                If (Me.IsServiceSet()) Then
                    Return Color.Magenta

                ElseIf (Me.IsBadLaserSet()) Then
                    Return Color.Magenta

                ElseIf (Me.IsBadFlowSet()) Then
                    Return Color.Blue

                ElseIf (Me.IsBadSamplerSet()) Then
                    Return Color.Blue

                ElseIf (Me.IsOverflowSet()) Then
                    Return Color.Orange

                ElseIf (Me.IsThresholdSet()) Then
                    Return Color.Red

                Else
                    Return Color.Black
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tests each of the seven named bits on its own against the channel type and keeps that
        ''' bit from the source only when it applies. For LASV, BadFlow plus BadLaser keeps only
        ''' BadLaser. A particle channel keeps all seven, and a code such as TEMP keeps none. Bits
        ''' outside the seven named flags are always dropped.
        ''' </summary>
        Public Shared Function Copy(typeData As DataType, statusData As Status) As Status

            Dim iNewStatusBits As StatusBits = statusData.Value
            Dim iStatusBits As StatusBits = 0

            If (DataType.StatusApplies(typeData, StatusBits.BadLaser)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.BadLaser)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.BadFlow)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.BadFlow)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.Service)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.Service)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.Overflow)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.Overflow)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.BadSampler)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.BadSampler)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.ThresholdHigh)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.ThresholdHigh)
            End If
            If (DataType.StatusApplies(typeData, StatusBits.ThresholdLow)) Then
                iStatusBits = iStatusBits Or (iNewStatusBits And StatusBits.ThresholdLow)
            End If
            Return New Status(iStatusBits)
        End Function

    End Structure

End Namespace
