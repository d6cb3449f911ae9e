Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Bribelio.Core.Resources

Namespace DataSets


    ''' <summary>
    ''' Represents Data's type. 
    ''' </summary> 
    <DefaultMember("Name")>
    Public Structure DataType
        Implements IComparable

        ' Public Constant Properties
        Public Const MaxTypeStringLength As Integer = 8

        ' Private Fields
        Private m_sType As String

        ' Shared, Private, and Public Constant Fields
        Private Shared s_typeDictionary As Dictionary(Of String, Resource(Of String))
        ''' <summary>
        ''' Format resources used only by FullName; each is passed to String.Format with the plain
        ''' Name as its {0} argument.
        ''' </summary>
        Private Shared s_resTypeNameLiquidCounts As Resource(Of String)
        Private Shared s_resTypeNameAirborneCounts As Resource(Of String)
        Private Shared s_resTypeNameLiquidNormalizedCounts As Resource(Of String)
        Private Shared s_resTypeNameAirborneNormalizedCounts As Resource(Of String)
        Private Shared s_resTypeNameDifferentialCounts As Resource(Of String)
        Private Shared s_resTypeNameIAQMassConcentration As Resource(Of String)
        Private Shared s_resTypeNameSummationCounts As Resource(Of String)
        ''' <summary>
        ''' Nothing becomes the empty code, which is the same code that DataTypes.None carries.
        ''' Other input is trimmed and then cut to its first 8 characters, so "  123.456789 " is
        ''' stored as "123.4567". Case is kept, so "l0.5" is not treated as liquid.
        ''' </summary>
        Public Sub New(sTypeStr As String)
            If (sTypeStr Is Nothing) Then
                m_sType = String.Empty
                Return
            End If

            ' Format the String
            sTypeStr = sTypeStr.Trim()

            ' Trimming runs before this length check, so surrounding blanks never count toward the
            ' 8-character limit.
            If (sTypeStr.Length > MaxTypeStringLength) Then
                sTypeStr = sTypeStr.Substring(0, MaxTypeStringLength)
            End If

            m_sType = sTypeStr
        End Sub
        ''' <summary>
        ''' Runs once, before the structure is first used, so every instance shares these resources
        ''' and the dictionary.
        ''' </summary>
        Shared Sub New()
            Dim resProxy = ResourceServices.Strings

            s_resTypeNameLiquidCounts = resProxy.FetchResource("DataSetTypeNameLiquidCounts")
            s_resTypeNameAirborneCounts = resProxy.FetchResource("DataSetTypeNameAirborneCounts")
            s_resTypeNameLiquidNormalizedCounts = resProxy.FetchResource("DataSetTypeNameLiquidNormalizedCounts")
            s_resTypeNameAirborneNormalizedCounts = resProxy.FetchResource("DataSetTypeNameAirborneNormalizedCounts")
            s_resTypeNameDifferentialCounts = resProxy.FetchResource("DataSetTypeNameDifferentialCounts")
            s_resTypeNameIAQMassConcentration = resProxy.FetchResource("DataSetTypeNameIAQ")
            s_resTypeNameSummationCounts = resProxy.FetchResource("DataSetTypeNameSummationCounts")

            ' Standard Data Type dictionary
            s_typeDictionary = New Dictionary(Of String, Resource(Of String))(64)

            If s_typeDictionary IsNot Nothing Then
                ' The dictionary uses default ordinal, case-sensitive keys, so only exact
                ' upper-case codes get a localized name; all other codes fall back to the raw code
                ' in Name.
                s_typeDictionary.Add("STIM", ResourceServices.Strings.FetchResource("DataTypeSampleTime"))
                s_typeDictionary.Add("SVOL", ResourceServices.Strings.FetchResource("DataTypeSampleVolume"))
                ' LSVOL reuses the sample volume resource, so it displays the same as SVOL.
                s_typeDictionary.Add("LSVOL", ResourceServices.Strings.FetchResource("DataTypeSampleVolume"))
                s_typeDictionary.Add("TEMP", ResourceServices.Strings.FetchResource("DataTypeTemperature"))
                s_typeDictionary.Add("RH", ResourceServices.Strings.FetchResource("DataTypeRelativeHumidity"))
                s_typeDictionary.Add("AIRV", ResourceServices.Strings.FetchResource("DataTypeAirVelocity"))
                s_typeDictionary.Add("DPRS", ResourceServices.Strings.FetchResource("DataTypeDiffPressure"))
                s_typeDictionary.Add("ESD", ResourceServices.Strings.FetchResource("DataTypeESD"))
                s_typeDictionary.Add("VOLT", ResourceServices.Strings.FetchResource("DataTypeVoltage"))
                s_typeDictionary.Add("FLOW", ResourceServices.Strings.FetchResource("DataTypeFlowRate"))
                s_typeDictionary.Add("LASV", ResourceServices.Strings.FetchResource("DataTypeLaserVoltage"))
                s_typeDictionary.Add("PRES", ResourceServices.Strings.FetchResource("DataTypePressure"))
                s_typeDictionary.Add("VAC", ResourceServices.Strings.FetchResource("DataTypeVacuum"))
                s_typeDictionary.Add("CALR", ResourceServices.Strings.FetchResource("DataTypeCalibrationReference"))
                s_typeDictionary.Add("MPOS", ResourceServices.Strings.FetchResource("DataTypeManifoldPosition"))
                s_typeDictionary.Add("COND", ResourceServices.Strings.FetchResource("DataTypeConductivity"))
            End If
        End Sub
        Public ReadOnly Property TypeString() As String
            Get
                Return m_sType
            End Get
        End Property
        ''' <summary>
        ''' Shortcut for the current-culture name; ToString and the non-particle branch of CompareTo
        ''' both go through this.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return Me.Name(System.Globalization.CultureInfo.CurrentCulture)
            End Get
        End Property
        ''' <summary>
        ''' An empty code yields an empty name. A particle channel yields its size text plus micron
        ''' text. A named channel yields its dictionary resource, or the raw code when the code is
        ''' unknown or the resource gives empty text.
        ''' </summary>
        Public ReadOnly Property Name(culture As System.Globalization.CultureInfo) As String
            Get
                ' By default, use the abbreviation
                Dim sTypeName As String
                Dim resDataType As Resource(Of String) = Nothing
                Dim sResDataType As String = String.Empty

                If (String.IsNullOrEmpty(m_sType)) Then
                    Return String.Empty
                End If

                If (culture Is Nothing) Then
                    culture = System.Globalization.CultureInfo.CurrentCulture
                End If

                ' Normalized Particle counts are always in Microns, so we create the display name by 
                ' adding ' Micron' to the regular particle count type name.
                If (Me.IsNormalizedParticleCount() OrElse Me.IsParticleCount() OrElse Me.IsDifferentialParticleCount() OrElse Me.IsIAQMassConcentration() OrElse Me.IsSummationParticleCount()) Then
                    ' For "LC0.5", ToParticleSize strips L and C and reads 0.5, and the formatted
                    ' size "0.5" is followed by a space and the micron string.
                    sTypeName = Me.ToParticleSizeString(culture) + " " + Core.Strings.DataTypeMicron
                Else
                    ' If the DataType string is in the standard list of types, then get the full name here.
                    If (s_typeDictionary.TryGetValue(m_sType, resDataType)) Then
                        If (resDataType IsNot Nothing) Then
                            sResDataType = resDataType.FetchValue(culture)
                        End If
                        If (sResDataType.Length > 0) Then
                            Return sResDataType
                        End If
                    End If
                    ' An unknown code such as "XYZ" is shown exactly as stored.
                    sTypeName = m_sType
                End If
                Return sTypeName
            End Get
        End Property

        Public ReadOnly Property FullName() As String
            Get
                Return Me.FullName(System.Globalization.CultureInfo.CurrentCulture)
            End Get
        End Property

        ''' <summary>
        ''' Starts from Name and wraps it in a kind-specific format only for particle channels.
        ''' Liquid versus airborne picks the format only for plain and normalized counts.
        ''' Differential, IAQ and summation each use one format whatever their L prefix. Named
        ''' channels return Name unchanged.
        ''' </summary>
        Public ReadOnly Property FullName(culture As System.Globalization.CultureInfo) As String

            Get
                Dim sFullName As String
                ' By default, get just the regular name
                sFullName = Me.Name(culture)
                ' The plain-count test comes first; "L0.5" counts here because IsParticleCount
                ' accepts a leading L.
                If (Me.IsParticleCount()) Then
                    If (Me.IsLiquidParticle()) Then
                        sFullName = String.Format(s_resTypeNameLiquidCounts.FetchValue(culture), sFullName)
                    Else
                        sFullName = String.Format(s_resTypeNameAirborneCounts.FetchValue(culture), sFullName)
                    End If
                ElseIf (Me.IsNormalizedParticleCount()) Then
                    If (Me.IsLiquidParticle()) Then
                        sFullName = String.Format(s_resTypeNameLiquidNormalizedCounts.FetchValue(culture), sFullName)
                    Else
                        sFullName = String.Format(s_resTypeNameAirborneNormalizedCounts.FetchValue(culture), sFullName)
                    End If
                ElseIf (Me.IsDifferentialParticleCount()) Then
                    sFullName = String.Format(s_resTypeNameDifferentialCounts.FetchValue(culture), sFullName)
                ElseIf (Me.IsIAQMassConcentration()) Then
                    sFullName = String.Format(s_resTypeNameIAQMassConcentration.FetchValue(culture), sFullName)
                ElseIf (Me.IsSummationParticleCount()) Then
                    sFullName = String.Format(s_resTypeNameSummationCounts.FetchValue(culture), sFullName)
                End If

                Return sFullName

            End Get
        End Property

        ''' <summary>
        ''' Returns true if Data is a particle size.
        ''' </summary> 
        Public Function IsParticle() As Boolean
            ' True for any of the five particle kinds, with or without an L prefix where that kind
            ' allows one.
            Return IsParticle(m_sType)
        End Function

        ''' <summary>
        ''' Returns true if the Data is a particle count type.
        ''' </summary> 
        Public Function IsParticleCount() As Boolean
            Return DataType.IsParticleCount(m_sType)
        End Function
        Public Function IsNormalizedParticleCount() As Boolean
            Return DataType.IsNormalizedParticleCount(m_sType)
        End Function
        Public Function IsDifferentialParticleCount() As Boolean
            Return DataType.IsDifferentialParticleCount(m_sType)
        End Function
        Public Function IsIAQMassConcentration() As Boolean
            Return DataType.IsIAQMassConcentration(m_sType)
        End Function
        Public Function IsSummationParticleCount() As Boolean
            Return DataType.IsSummationParticleCount(m_sType)
        End Function
        Public Function IsAirborneParticle() As Boolean
            Return DataType.IsAirborneParticle(m_sType)
        End Function
        Public Function IsLiquidParticle() As Boolean
            Return DataType.IsLiquidParticle(m_sType)
        End Function
        Public Function ToParticleSize() As Double
            Dim sParticleSize As String

            If m_sType Is Nothing Then Return 0

            sParticleSize = m_sType
            If (sParticleSize.StartsWith("L")) Then
                sParticleSize = sParticleSize.Substring(1)
            End If
            If (sParticleSize.StartsWith("C")) Then
                sParticleSize = sParticleSize.Substring(1)
            End If
            If (sParticleSize.StartsWith("D")) Then
                sParticleSize = sParticleSize.Substring(1)
            End If
            If (sParticleSize.StartsWith("I")) Then
                sParticleSize = sParticleSize.Substring(1)
            End If
            If (sParticleSize.StartsWith("S")) Then
                sParticleSize = sParticleSize.Substring(1)
            End If

            If (Not IsParticleCount(sParticleSize)) Then
                Return 0
            End If
            Return Core.ExpressConvert.StringToFloat(sParticleSize, True)
        End Function
        Public Function ToParticleSizeString() As String
            Return Me.ToParticleSizeString(System.Globalization.CultureInfo.CurrentCulture)
        End Function
        ''' <summary>
        ''' Named channels give empty text. The pattern always shows at least one integer and one
        ''' decimal digit and at most five decimals, so 0.5 gives "0.5", 10 gives "10.0" and
        ''' 0.123456 gives "0.12346". The decimal separator follows the given culture.
        ''' </summary>
        Public Function ToParticleSizeString(culture As System.Globalization.CultureInfo) As String
            If (Not Me.IsParticle()) Then
                Return String.Empty
            End If
            If (culture Is Nothing) Then culture = System.Globalization.CultureInfo.CurrentCulture
            Return String.Format(culture, "{0:####0.0####}", Me.ToParticleSize())
        End Function
        ''' <summary>
        ''' Forwards the stored code; see the shared overload for the excluded codes.
        ''' </summary>
        Public Function IsSelectable() As Boolean
            Return DataType.IsSelectable(m_sType)
        End Function
        Public Function StatusApplies(iStatus As StatusBits) As Boolean
            Return DataType.StatusApplies(m_sType, iStatus)
        End Function
        ''' <summary>
        ''' Returns the localized display name, so the result depends on culture and is not the
        ''' stored code; use TypeString to get the code back.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
        ''' <summary>
        ''' Returns true if Data is a particle size.
        ''' </summary> 
        Public Shared Function IsParticle(sType As String) As Boolean
            Return (IsNormalizedParticleCount(sType) OrElse IsParticleCount(sType) OrElse IsDifferentialParticleCount(sType) OrElse IsIAQMassConcentration(sType) OrElse IsSummationParticleCount(sType))
        End Function

        ''' <summary>
        ''' Returns true if the Data is a particle count type.
        ''' </summary> 
        Public Shared Function IsParticleCount(sTypeStr As String) As Boolean

            If (sTypeStr Is Nothing) Then
                Return False
            End If
            If (sTypeStr.Length <= 0) Then
                Return False
            End If
            If (sTypeStr.StartsWith("L")) Then
                sTypeStr = sTypeStr.Substring(1)
                If (sTypeStr.Length <= 0) Then
                    Return False
                End If
            End If

            Dim c As Char
            For Each c In sTypeStr
                If (Not Char.IsDigit(c)) AndAlso (" "c <> c) AndAlso ("."c <> c) Then
                    Return False
                End If
            Next c

            Return True
        End Function
        ''' <summary>
        ''' Accepts C or LC before a plain count, so "C0.5" and "LC0.5" pass and "C" alone fails.
        ''' </summary>
        Public Shared Function IsNormalizedParticleCount(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then
                Return False
            End If
            If (sTypeStr.Length < 2) Then
                Return False
            End If

            If (sTypeStr.StartsWith("C")) Then
                sTypeStr = sTypeStr.Substring(1)
            ElseIf (sTypeStr.StartsWith("LC")) Then
                sTypeStr = sTypeStr.Substring(2)
            Else
                Return False
            End If

            Return DataType.IsParticleCount(sTypeStr)
        End Function
        ''' <summary>
        ''' Accepts D or LD before a plain count.
        ''' </summary>
        Public Shared Function IsDifferentialParticleCount(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then
                Return False
            End If
            If (sTypeStr.Length < 2) Then
                Return False
            End If

            If (sTypeStr.StartsWith("D")) Then
                sTypeStr = sTypeStr.Substring(1)
            ElseIf (sTypeStr.StartsWith("LD")) Then
                sTypeStr = sTypeStr.Substring(2)
            Else
                Return False
            End If

            Return DataType.IsParticleCount(sTypeStr)
        End Function
        Public Shared Function IsIAQMassConcentration(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then Return False
            If (sTypeStr.Length < 1) Then Return False

            If (sTypeStr.StartsWith("I")) Then
                sTypeStr = sTypeStr.Substring(1)
            Else
                Return False
            End If

            Return DataType.IsParticleCount(sTypeStr)
        End Function
        ''' <summary>
        ''' Accepts S or LS before a plain count; "SVOL" fails because "VOL" is not numeric.
        ''' </summary>
        Public Shared Function IsSummationParticleCount(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then Return False
            If (sTypeStr.Length < 1) Then Return False

            If (sTypeStr.StartsWith("S")) Then
                sTypeStr = sTypeStr.Substring(1)
            ElseIf (sTypeStr.StartsWith("LS")) Then
                sTypeStr = sTypeStr.Substring(2)
            Else
                Return False
            End If

            Return DataType.IsParticleCount(sTypeStr)
        End Function
        ''' <summary>
        ''' Any particle code that does not start with L; named codes such as "TEMP" give False
        ''' because IsParticle rejects them.
        ''' </summary>
        Public Shared Function IsAirborneParticle(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then
                Return False
            End If
            If (sTypeStr.Length <= 0) Then
                Return False
            End If
            If (sTypeStr.StartsWith("L")) Then
                Return False
            End If
            Return IsParticle(sTypeStr)
        End Function
        ''' <summary>
        ''' Requires a leading L and a valid particle code; "LSVOL" gives False because neither the
        ''' summation test nor the plain-count test accepts it.
        ''' </summary>
        Public Shared Function IsLiquidParticle(sTypeStr As String) As Boolean
            If (sTypeStr Is Nothing) Then
                Return False
            End If
            If (sTypeStr.Length < 2) Then
                Return False
            End If
            If (Not sTypeStr.StartsWith("L")) Then
                Return False
            End If
            Return IsParticle(sTypeStr)
        End Function
        ''' <summary>
        ''' A size of zero or less gives the empty code, the same as DataTypes.None. Otherwise the
        ''' size is formatted with the same pattern used for display, and the constructor cuts it to
        ''' 8 characters.
        ''' </summary>
        Public Shared Function CreateAirborneParticleCountType(dParticleSize As Double) As DataType
            If (dParticleSize <= 0.0#) Then Return New DataType("")
            Return New DataType(Core.ExpressConvert.FloatToUsaNumericString(dParticleSize, "####0.0####"))
        End Function
        ''' <summary>
        ''' Each Create variant builds the airborne code first and adds its prefix only when that
        ''' code is non-empty, so an invalid size never yields a bare prefix. The prefixed text goes
        ''' through the constructor again, so a 9-character size text first becomes 8 characters and
        ''' then, with "LC" added, is cut back to 8.
        ''' </summary>
        Public Shared Function CreateAirborneNormalizedParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("C" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateDifferentialParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("D" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateLiquidDifferentialParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("LD" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateIAQMassConcentrationType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("I" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateSummationParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("S" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateLiquidSummationParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("LS" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateLiquidParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("L" + typeData.TypeString)
            End If
            Return typeData
        End Function
        Public Shared Function CreateLiquidNormalizedParticleCountType(dParticleSize As Double) As DataType
            Dim typeData As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
            If (typeData.TypeString.Length > 0) Then
                typeData = New DataType("LC" + typeData.TypeString)
            End If
            Return typeData
        End Function
        ''' <summary>
        ''' Nothing gives False. After trimming, only FLOW, LASV and VAC are excluded, with a
        ''' case-sensitive match. Every other code, including empty and particle codes, is
        ''' selectable.
        ''' </summary>
        Public Shared Function IsSelectable(sType As String) As Boolean
            If (sType Is Nothing) Then
                Return False
            End If
            sType = sType.Trim()
            If (sType.Equals("FLOW")) OrElse (sType.Equals("LASV")) OrElse sType.Equals("VAC") Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Lets callers pass a DataType; Status.Copy uses this overload.
        ''' </summary>
        Public Shared Function StatusApplies(typeData As DataType, iStatus As StatusBits) As Boolean
            Return DataType.StatusApplies(typeData.TypeString, iStatus)
        End Function
        ''' <summary>
        ''' Checked one bit at a time by Status.Copy. Particle channels accept any non-zero status.
        ''' STIM, SVOL, LSVOL and FLOW accept only BadFlow, Service or BadSampler. LASV accepts
        ''' BadLaser or Service, and MPOS accepts BadSampler. Every other code, and a combined
        ''' status with none of the listed bits, gives False. Unlike IsSelectable, the code is not
        ''' trimmed here.
        ''' </summary>
        Public Shared Function StatusApplies(sType As String, iStatus As StatusBits) As Boolean
            If (sType Is Nothing) Then
                Return False
            End If
            If (IsParticle(sType)) Then
                If (iStatus <> 0) Then
                    ' All status bits apply.
                    Return True
                Else
                    Return False
                End If

            ElseIf (sType.Equals("STIM") OrElse sType.Equals("SVOL") OrElse sType.Equals("LSVOL") OrElse sType.Equals("FLOW")) Then
                If ((iStatus And StatusBits.BadFlow) = 0) AndAlso ((iStatus And StatusBits.Service) = 0) AndAlso ((iStatus And StatusBits.BadSampler) = 0) Then
                    Return False
                Else
                    Return True
                End If
            ElseIf (sType.Equals("LASV")) Then
                If ((iStatus And StatusBits.BadLaser) = 0) AndAlso ((iStatus And StatusBits.Service) = 0) Then
                    Return False
                Else
                    Return True
                End If
            ElseIf (sType.Equals("MPOS")) Then
                If ((iStatus And StatusBits.BadSampler) <> 0) Then
                    Return True
                End If
                Return False
            End If
            ' No submission error applies to anything else.
            Return False
        End Function
        ''' <summary>
        ''' A default structure holds Nothing rather than an empty string; mapping it to empty keeps
        ''' this hash consistent with Equals, so it matches None.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return If(m_sType, String.Empty).GetHashCode()
        End Function
        ''' <summary>
        ''' An ordinal, case-sensitive comparison of the raw codes, so "temp" does not equal "TEMP",
        ''' and a default instance equals None.
        ''' </summary>
        Public Overloads Function Equals(type As DataType) As Boolean
            If (String.Equals(If(m_sType, String.Empty), If(type.m_sType, String.Empty))) Then
                Return True
            End If
            Return False
        End Function
        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            If (obj IsNot Nothing) AndAlso (TypeOf obj Is DataType) Then
                Return Me.Equals(CType(obj, DataType))
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' When both codes are particle channels, they order by numeric size first. Equal sizes
        ''' then put airborne before liquid. Within the same medium the order is plain &lt;
        ''' normalized &lt; differential &lt; IAQ &lt; summation. For example, "0.5" precedes
        ''' "L0.5", and "C1" precedes "D1". Pairs with no listed rule, such as two equal codes, keep
        ''' the size result 0. Any pair with a named channel compares display names instead.
        ''' </summary>
        Public Function CompareTo(typeData As DataType) As Integer

            Dim iRet As Integer = 1

            If (Me.IsParticle() AndAlso typeData.IsParticle()) Then
                iRet = Me.ToParticleSize().CompareTo(typeData.ToParticleSize())
                If (iRet = 0) Then
                    If (Me.IsAirborneParticle() AndAlso typeData.IsLiquidParticle()) Then
                        iRet = -1
                    ElseIf (Me.IsLiquidParticle() AndAlso typeData.IsAirborneParticle()) Then
                        iRet = 1
                    ElseIf (Me.IsParticleCount() AndAlso typeData.IsNormalizedParticleCount()) Then
                        iRet = -1
                    ElseIf (Me.IsNormalizedParticleCount() AndAlso typeData.IsParticleCount()) Then
                        iRet = 1
                    ElseIf (Me.IsParticleCount() AndAlso typeData.IsDifferentialParticleCount()) Then
                        iRet = -1
                    ElseIf (Me.IsNormalizedParticleCount() AndAlso typeData.IsDifferentialParticleCount()) Then
                        iRet = -1
                    ElseIf (Me.IsDifferentialParticleCount() AndAlso typeData.IsParticleCount()) Then
                        iRet = 1
                    ElseIf (Me.IsDifferentialParticleCount() AndAlso typeData.IsNormalizedParticleCount()) Then
                        iRet = 1
                    ElseIf Me.IsParticleCount() AndAlso typeData.IsIAQMassConcentration() Then
                        iRet = -1
                    ElseIf Me.IsNormalizedParticleCount() AndAlso typeData.IsIAQMassConcentration() Then
                        iRet = -1
                    ElseIf Me.IsDifferentialParticleCount() AndAlso typeData.IsIAQMassConcentration() Then
                        iRet = -1
                    ElseIf Me.IsIAQMassConcentration() AndAlso typeData.IsParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsIAQMassConcentration() AndAlso typeData.IsNormalizedParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsIAQMassConcentration() AndAlso typeData.IsDifferentialParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsParticleCount() AndAlso typeData.IsSummationParticleCount() Then
                        iRet = -1
                    ElseIf Me.IsNormalizedParticleCount() AndAlso typeData.IsSummationParticleCount() Then
                        iRet = -1
                    ElseIf Me.IsDifferentialParticleCount() AndAlso typeData.IsSummationParticleCount() Then
                        iRet = -1
                    ElseIf Me.IsIAQMassConcentration() AndAlso typeData.IsSummationParticleCount() Then
                        iRet = -1
                    ElseIf Me.IsSummationParticleCount() AndAlso typeData.IsParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsSummationParticleCount() AndAlso typeData.IsNormalizedParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsSummationParticleCount() AndAlso typeData.IsDifferentialParticleCount() Then
                        iRet = 1
                    ElseIf Me.IsSummationParticleCount() AndAlso typeData.IsIAQMassConcentration() Then
                        iRet = 1
                    End If
                End If
            Else
                ' A culture-sensitive comparison of localized names, so the order of named
                ' channels can change with the current culture.
                iRet = Me.Name.CompareTo(typeData.Name)
            End If

            Return iRet
        End Function

        ''' <summary>
        ''' Nothing and objects that are not DataType values always return 1, so this instance sorts
        ''' after them.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If (obj Is Nothing) Then
                Return 1
            End If
            If (Not TypeOf obj Is DataType) Then
                Return 1
            End If
            Return Me.CompareTo(CType(obj, DataType))
        End Function
    End Structure

End Namespace
