' Represents a measurement unit as a value type that pairs a canonical unit string with a
' UnitTypeID, and provides localized short and long names, display precision and conversion
' factors. Input strings are normalized through a shared alias table. The table is filled once by
' the shared constructor and keyed by upper-cased alias, and each entry gives the canonical string
' and the name resources. The instance constructor trims and truncates the input, looks it up in
' that table, swaps in the canonical string when found, and then derives the ID through a
' case-sensitive Select. Equality uses the canonical string, and the hash code uses the ID.
Imports System.Globalization
Imports Bribelio.Core.Resources

Namespace DataSets
Public Structure Units
    ''' <summary>
    ''' Input longer than this is cut to its first 8 characters before lookup, so aliases and
    ''' canonical strings longer than 8 characters can never be matched by the constructor.
    ''' </summary>
    Public Const MaxTypeStringLength As Integer = 8

    ''' <summary>
    ''' Holds the canonical string when the input matched an alias; otherwise it holds the trimmed,
    ''' truncated input as given. It is Nothing in a default-initialized structure, which the name
    ''' properties and Equals treat as empty.
    ''' </summary>
    Private m_sType As String
    ''' <summary>
    ''' Derived from m_sType once in the constructor and never recomputed, so the two fields stay in
    ''' step only because neither is changed afterwards.
    ''' </summary>
    Private m_iTypeID As UnitTypeID


    ''' <summary>
    ''' Maps an upper-cased alias to a UnitInfo that is shared by every alias of the same unit. For
    ''' example, "%", "PCT" and "PER" all point to one object whose TypeString is "%".
    ''' </summary>
    Private Shared s_typeDictionary As Dictionary(Of String, UnitInfo)


#Region "Constructors"
    ''' <summary>
    ''' Normalizes a free-form unit string. For example, "  pct " is trimmed to "pct", looked up as
    ''' "PCT", replaced by "%", and then mapped to Percent. An unknown "xyz" keeps its text and gets
    ''' UnitTypeID.None.
    ''' </summary>
    Public Sub New(sUnitType As String)

        Dim info As UnitInfo = Nothing

        ' A null input becomes an empty string, so the later ToUpper and Select calls never see
        ' Nothing. The empty string is not a dictionary key, so the result is None.
        If (sUnitType Is Nothing) Then
            m_sType = String.Empty
        Else
            m_sType = sUnitType.Trim()

            If m_sType.Length > MaxTypeStringLength Then
                m_sType = m_sType.Substring(0, MaxTypeStringLength)
            End If
        End If

        ' The lookup ignores case because both the keys and the probe are upper-cased, so "ma",
        ' "MA" and "mA" all resolve to milliamps, and "m" and "M" both resolve to meters. Only a
        ' match replaces the text with the canonical casing that TypeStringToTypeID expects.
        If s_typeDictionary.TryGetValue(m_sType.ToUpper(), info) Then
            m_sType = info.TypeString
        End If

        ' This runs after canonicalization, so any alias reaches its ID. Text with no dictionary
        ' entry must already be in the exact case listed in the Select, or the ID is None.
        m_iTypeID = TypeStringToTypeID(m_sType)

    End Sub

#End Region

#Region "Initializer"

    ''' <summary>
    ''' Builds the alias table once, before any Units member is first used. Each canonical entry
    ''' receives long and short name resources, which are resolved per culture later rather than
    ''' here.
    ''' </summary>
    Shared Sub New()
        Dim strings = ResourceServices.Strings

        ' The initial capacity of 64 only presizes the table. It does not limit how many entries
        ' it can hold.
        s_typeDictionary = New Dictionary(Of String, UnitInfo)(64)

        If (s_typeDictionary IsNot Nothing) Then

            ' Each unit's first key is its canonical string. Every UnitInfo TypeString should
            ' match a Case in TypeStringToTypeID exactly, or instances built from that unit's
            ' aliases get UnitTypeID.None.
            AddToHashtable("#", New UnitInfo("#", strings.FetchResource("UnitLongNameCounts"), strings.FetchResource("UnitShortNameCounts")))

            Dim unitInfoPercent As New UnitInfo("%", strings.FetchResource("UnitLongNamePercent"), strings.FetchResource("UnitShortNamePercent"))
            AddToHashtable("%", unitInfoPercent)
            AddToHashtable("PCT", unitInfoPercent)
            AddToHashtable("PER", unitInfoPercent)

            Dim unitInfoSeconds As New UnitInfo("s", strings.FetchResource("UnitLongNameSeconds"), strings.FetchResource("UnitShortNameSeconds"))
            AddToHashtable("s", unitInfoSeconds)
            AddToHashtable("SEC", unitInfoSeconds)
            AddToHashtable("SECS", unitInfoSeconds)
            ' Units without extra aliases are registered inline under their canonical string only.
            AddToHashtable("min", New UnitInfo("min", strings.FetchResource("UnitLongNameMinutes"), strings.FetchResource("UnitShortNameMinutes")))
            AddToHashtable("hour", New UnitInfo("hour", strings.FetchResource("UnitLongNameHours"), strings.FetchResource("UnitShortNameHours")))

            Dim unitInfoFarenheit As New UnitInfo("F", strings.FetchResource("UnitLongNameFahrenheit"), strings.FetchResource("UnitShortNameFahrenheit"))
            AddToHashtable("F", unitInfoFarenheit)
            AddToHashtable("DEGF", unitInfoFarenheit)
            Dim unitInfoC As New UnitInfo("C", strings.FetchResource("UnitLongNameCelsius"), strings.FetchResource("UnitShortNameCelsius"))
            AddToHashtable("C", unitInfoC)
            AddToHashtable("DEGC", unitInfoC)
            AddToHashtable("K", New UnitInfo("K", strings.FetchResource("UnitLongNameKelvin"), strings.FetchResource("UnitShortNameKelvin")))

            Dim unitInfoFeet As New UnitInfo("ft", strings.FetchResource("UnitLongNameFeet"), strings.FetchResource("UnitShortNameFeet"))
            AddToHashtable("ft", unitInfoFeet)
            AddToHashtable("FEET", unitInfoFeet)
            AddToHashtable("FOOT", unitInfoFeet)

            Dim unitInfoSQFt As New UnitInfo("ft^2", strings.FetchResource("UnitLongNameSquareFeet"), strings.FetchResource("UnitShortNameSquareFeet"))
            AddToHashtable("ft^2", unitInfoSQFt)
            AddToHashtable("FT2", unitInfoSQFt)

            Dim unitInfoCFT As New UnitInfo("ft^3", strings.FetchResource("UnitLongNameCubicFeet"), strings.FetchResource("UnitShortNameCubicFeet"))
            AddToHashtable("ft^3", unitInfoCFT)
            AddToHashtable("FT3", unitInfoCFT)

            ' meters
            AddToHashtable("m", New UnitInfo("m", strings.FetchResource("UnitLongNameMeters"), strings.FetchResource("UnitShortNameMeters")))

            Dim unitInfoSQM As New UnitInfo("m^2", strings.FetchResource("UnitLongNameSquareMeters"), strings.FetchResource("UnitShortNameSquareMeters"))
            AddToHashtable("m^2", unitInfoSQM)
            AddToHashtable("M2", unitInfoSQM)

            Dim unitInfoCM As New UnitInfo("m^3", strings.FetchResource("UnitLongNameCubicMeters"), strings.FetchResource("UnitShortNameCubicMeters"))
            AddToHashtable("m^3", unitInfoCM)
            AddToHashtable("M3", unitInfoCM)

            AddToHashtable("L", New UnitInfo("L", strings.FetchResource("UnitLongNameLiters"), strings.FetchResource("UnitShortNameLiters")))
            AddToHashtable("ml", New UnitInfo("ml", strings.FetchResource("UnitLongNameMilliliters"), strings.FetchResource("UnitShortNameMilliliters")))

            ' "CF/M" and "F3/M" are stored upper-cased, so "cf/m" and "f3/m" also resolve to
            ' "CFM".
            Dim unitInfoCFM As New UnitInfo("CFM", strings.FetchResource("UnitLongNameCFM"), strings.FetchResource("UnitShortNameCFM"))
            AddToHashtable("CFM", unitInfoCFM)
            AddToHashtable("CF/M", unitInfoCFM)
            AddToHashtable("F3/M", unitInfoCFM)

            Dim unitInfoCMM As New UnitInfo("CMM", strings.FetchResource("UnitLongNameCMM"), strings.FetchResource("UnitShortNameCMM"))
            AddToHashtable("CMM", unitInfoCMM)
            AddToHashtable("M3/M", unitInfoCMM)

            Dim unitInfoLPM As New UnitInfo("LPM", strings.FetchResource("UnitLongNameLitersPerMinute"), strings.FetchResource("UnitShortNameLitersPerMinute"))
            AddToHashtable("LPM", unitInfoLPM)
            AddToHashtable("L/m", unitInfoLPM)

            Dim unitInfoMLPM As New UnitInfo("mlpm", strings.FetchResource("UnitLongNameMillilitersPerMinute"), strings.FetchResource("UnitShortNameMillilitersPerMinute"))
            AddToHashtable("mlpm", unitInfoMLPM)
            AddToHashtable("ml/m", unitInfoMLPM)

            AddToHashtable("p/f3", New UnitInfo("p/f3", strings.FetchResource("UnitLongNameParticlesPerCubicFeet"), strings.FetchResource("UnitShortNameParticlesPerCubicFeet")))
            AddToHashtable("p/m3", New UnitInfo("p/m3", strings.FetchResource("UnitLongNameParticlesPerCubicMeter"), strings.FetchResource("UnitShortNameParticlesPerCubicMeter")))
            AddToHashtable("p/L", New UnitInfo("p/L", strings.FetchResource("UnitLongNameParticlesPerLiter"), strings.FetchResource("UnitShortNameParticlesPerLiter")))
            AddToHashtable("p/ml", New UnitInfo("p/ml", strings.FetchResource("UnitLongNameParticlesPerMilliliter"), strings.FetchResource("UnitShortNameParticlesPerMilliliter")))

            Dim unitInfoFPM As New UnitInfo("ft/m", strings.FetchResource("UnitLongNameFeetPerMinute"), strings.FetchResource("UnitShortNameFeetPerMinute"))
            AddToHashtable("ft/m", unitInfoFPM)
            AddToHashtable("FPM", unitInfoFPM)

            Dim unitInfoMPS As New UnitInfo("m/s", strings.FetchResource("UnitLongNameMetersPerSecond"), strings.FetchResource("UnitShortNameMetersPerSecond"))
            AddToHashtable("m/s", unitInfoMPS)
            AddToHashtable("MPS", unitInfoMPS)

            ' The doubled quote is an escaped quote character, so the canonical string is the four
            ' characters "H2O preceded by a quote mark.
            Dim unitInfoIH2O As New UnitInfo("""H2O", strings.FetchResource("UnitLongNameInchesOfH2O"), strings.FetchResource("UnitShortNameInchesOfH2O"))
            AddToHashtable("""H2O", unitInfoIH2O)
            AddToHashtable("IH2O", unitInfoIH2O)

            Dim unitInfoIHG As New UnitInfo("""Hg", strings.FetchResource("UnitLongNameInchesOfHG"), strings.FetchResource("UnitShortNameInchesOfHG"))
            AddToHashtable("""Hg", unitInfoIHG)
            AddToHashtable("IHG", unitInfoIHG)
            ' The key is two apostrophes followed by HG, which gives a third spelling that
            ' resolves to the same inches-of-mercury entry.
            AddToHashtable("''HG", unitInfoIHG)

            AddToHashtable("mmWa", New UnitInfo("mmWa", strings.FetchResource("UnitLongNameMillimetersOfH2O"), strings.FetchResource("UnitShortNameMillimetersOfH2O")))
            AddToHashtable("mmHg", New UnitInfo("mmHg", strings.FetchResource("UnitLongNameMillimetersOfHG"), strings.FetchResource("UnitShortNameMillimetersOfHG")))
            AddToHashtable("cmHg", New UnitInfo("cmHg", strings.FetchResource("UnitLongNameCentimetersOfHG"), strings.FetchResource("UnitShortNameCentimetersOfHG")))
            AddToHashtable("Pa", New UnitInfo("Pa", strings.FetchResource("UnitLongNamePascals"), strings.FetchResource("UnitShortNamePascals")))
            AddToHashtable("kPa", New UnitInfo("kPa", strings.FetchResource("UnitLongNameKilopascals"), strings.FetchResource("UnitShortNameKilopascals")))

            Dim unitInfoBar As New UnitInfo("Bar", strings.FetchResource("UnitLongNameBar"), strings.FetchResource("UnitShortNameBar"))
            AddToHashtable("Bar", unitInfoBar)
            AddToHashtable("BARS", unitInfoBar)

            AddToHashtable("mBar", New UnitInfo("mBar", strings.FetchResource("UnitLongNameMillibar"), strings.FetchResource("UnitShortNameMillibar")))

            Dim unitInfoVolts As New UnitInfo("V", strings.FetchResource("UnitLongNameVolts"), strings.FetchResource("UnitShortNameVolts"))
            AddToHashtable("V", unitInfoVolts)
            AddToHashtable("VOLT", unitInfoVolts)

            AddToHashtable("mV", New UnitInfo("mV", strings.FetchResource("UnitLongNameMillivolts"), strings.FetchResource("UnitShortNameMillivolts")))

            Dim unitInfoAmps As New UnitInfo("A", strings.FetchResource("UnitLongNameAmps"), strings.FetchResource("UnitShortNameAmps"))
            AddToHashtable("A", unitInfoAmps)
            AddToHashtable("AMP", unitInfoAmps)
            AddToHashtable("AMPS", unitInfoAmps)

            AddToHashtable("mA", New UnitInfo("mA", strings.FetchResource("UnitLongNameMilliamps"), strings.FetchResource("UnitShortNameMilliamps")))

            Dim unitInfoOhms As New UnitInfo("Ohm", strings.FetchResource("UnitLongNameOhms"), strings.FetchResource("UnitShortNameOhms"))
            AddToHashtable("Ohm", unitInfoOhms)
            AddToHashtable("OHMS", unitInfoOhms)

            AddToHashtable("mOhm", New UnitInfo("mOhm", strings.FetchResource("UnitLongNameMilliohms"), strings.FetchResource("UnitShortNameMilliohms")))

            ' "uS" is an ASCII alias for the micro sign, so "us" or "US" typed in plain text
            ' resolves to "µS/cm".
            Dim unitInfoCond As New UnitInfo("µS/cm", strings.FetchResource("UnitLongNameMicroSiemensPerCentimeter"), strings.FetchResource("UnitShortNameMicroSiemensPerCentimeter"))
            AddToHashtable("µS/cm", unitInfoCond)
            AddToHashtable("COND", unitInfoCond)
            AddToHashtable("uS", unitInfoCond)

            ' "µg/m^3" is six characters, which fits within MaxTypeStringLength. A key longer than
            ' eight characters could never be reached by the constructor.
            Dim unitInfoUGAir As New UnitInfo("µg/m^3", strings.FetchResource("UnitLongNameMicrogramsPerCubicMeter"), strings.FetchResource("UnitShortNameMicrogramsPerCubicMeter"))
            AddToHashtable("µg/m^3", unitInfoUGAir)
            AddToHashtable("µg/m3", unitInfoUGAir)

            Dim unitInfoUGAirFT As New UnitInfo("µg/ft^3", strings.FetchResource("UnitLongNameMicrogramsPerCubicFeet"), strings.FetchResource("UnitShortNameMicrogramsPerCubicFeet"))
            AddToHashtable("µg/ft^3", unitInfoUGAirFT)
            AddToHashtable("µg/f3", unitInfoUGAirFT)


        End If
    End Sub

    ''' <summary>
    ''' Keys are upper-cased before insertion. Dictionary.Add throws on a duplicate key, so
    ''' registering two aliases that differ only in case would make the shared constructor fail and
    ''' leave the Units type unusable.
    ''' </summary>
    Private Shared Sub AddToHashtable(sUnitType As String, info As UnitInfo)
        s_typeDictionary.Add(sUnitType.ToUpper(), info)
    End Sub


#End Region


#Region "Static constructors"

    ''' <summary>
    ''' Returns the unit type ID for a units type string. Unknown strings give UnitTypeID.None.
    ''' </summary>
    ''' <param name="sUnitsType">A case sensitive string to represent units type</param>
    ''' <returns>Returns the UnitTypeID for the specified units</returns>
    Public Shared Function TypeStringToTypeID(sUnitsType As String) As UnitTypeID
        ' The comparison is ordinal and case sensitive, using VB's default Option Compare Binary.
        ' It is meant to receive canonical strings produced by the constructor's alias lookup, so
        ' "PCT" passed here directly returns None.
        Select Case sUnitsType
            Case "#"
                Return UnitTypeID.Count
            Case "%"
                Return UnitTypeID.Percent
            Case "s"
                Return UnitTypeID.Seconds
            Case "min"
                Return UnitTypeID.Minutes
            Case "hour"
                Return UnitTypeID.Hours
            Case "F"
                Return UnitTypeID.Fahrenheit
            Case "C"
                Return UnitTypeID.Celsius
            Case "K"
                Return UnitTypeID.Kelvin
            Case "ft"
                Return UnitTypeID.Feet
            Case "m"
                Return UnitTypeID.Meters
            Case "ft^2"
                Return UnitTypeID.FeetSquared
            Case "m^2"
                Return UnitTypeID.MetersSquared
            Case "ft^3"
                Return UnitTypeID.FeetCubed
            Case "m^3"
                Return UnitTypeID.MetersCubed
            Case "L"
                Return UnitTypeID.Liters
            Case "ml"
                Return UnitTypeID.Milliliters
            Case "CFM"
                Return UnitTypeID.CubicFeetPerMinute
            Case "CMM"
                Return UnitTypeID.CubicMetersPerMinute
            Case "LPM"
                Return UnitTypeID.LitersPerMinute
            Case "mlpm"
                Return UnitTypeID.MillilitersPerMinute
            Case "p/f3"
                Return UnitTypeID.ParticlesPerCubicFoot
            Case "p/m3"
                Return UnitTypeID.ParticlesPerCubicMeter
            Case "p/L"
                Return UnitTypeID.ParticlesPerLiter
            Case "p/ml"
                Return UnitTypeID.ParticlesPerMilliliter
            Case "ft/m"
                Return UnitTypeID.FeetPerMinute
            Case "m/s"
                Return UnitTypeID.MetersPerSecond
            Case """H2O"
                Return UnitTypeID.InchesH2O
            Case """Hg"
                Return UnitTypeID.InchesHg
            Case "mmWa"
                Return UnitTypeID.mmH2O
            Case "mmHg"
                Return UnitTypeID.mmHg
            Case "cmHg"
                Return UnitTypeID.cmHg
            Case "Pa"
                Return UnitTypeID.Pascals
            Case "kPa"
                Return UnitTypeID.Kilopascals
            Case "Bar"
                Return UnitTypeID.Bar
            Case "mBar"
                Return UnitTypeID.Millibar
            Case "V"
                Return UnitTypeID.Volts
            Case "mV"
                Return UnitTypeID.Millivolts
            Case "A"
                Return UnitTypeID.Amps
            Case "mA"
                Return UnitTypeID.Milliamps
            Case "Ohm"
                Return UnitTypeID.Ohms
            Case "mOhm"
                Return UnitTypeID.Milliohms
            ' "MOhms" and "MOhms-cm" have no entry in the alias table, so instances reach these
            ' IDs only when the constructor receives exactly this casing.
            Case "MOhms"
                Return UnitTypeID.MegaOhms
            Case "µS/cm"
                Return UnitTypeID.MicroSiemensPerCentimeter
            Case "MOhms-cm"
                Return UnitTypeID.MegaOhmsCentimeter
            Case "µg/m^3"
                Return UnitTypeID.MicrogramsPerCubicMeter
            Case "µg/ft^3"
                Return UnitTypeID.MicrogramsPerCubicFeet
            ' Any text not listed, including the empty string and Nothing, yields None rather than
            ' an exception.
            Case Else
                Return UnitTypeID.None
        End Select

    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the type string for this unit
    ''' </summary>
    Public ReadOnly Property TypeString() As String
        Get
            Return m_sType
        End Get
    End Property

    ''' <summary>
    ''' Gets the type for this unit
    ''' </summary>
    Public ReadOnly Property TypeID() As UnitTypeID
        Get
            Return m_iTypeID
        End Get
    End Property

    ''' <summary>
    ''' Uses the current culture. The parameterized overload below does the lookup and fallback.
    ''' </summary>
    Public ReadOnly Property NameShort As String
        Get
            Return NameShort(CultureInfo.CurrentCulture)
        End Get
    End Property

    ''' <summary>
    ''' Resolves the short display name through the alias table and the name resource. For example,
    ''' for "%" it returns the resource value for UnitShortNamePercent in the given culture, and for
    ''' an unknown "xyz" it returns "xyz".
    ''' </summary>
    Public ReadOnly Property NameShort(ByVal culture As CultureInfo) As String
        Get
            ' An empty or default-initialized unit has no name, so it returns an empty string
            ' instead of trying a lookup with a null m_sType.
            If (String.IsNullOrEmpty(m_sType)) Then
                Return String.Empty
            End If

            If (culture Is Nothing) Then
                culture = CultureInfo.CurrentCulture
            End If

            If (s_typeDictionary IsNot Nothing) Then
                Dim info As UnitInfo = Nothing
                ' The stored string is upper-cased to match the table's keys. A miss leaves info
                ' as Nothing, which leads to the fallback below.
                s_typeDictionary.TryGetValue(m_sType.ToUpper(), info)

                If (info IsNot Nothing) Then
                    Dim name = info.NameShortResource.FetchValue(culture)
                    ' An empty localized value counts as missing, so the raw type string is shown
                    ' rather than a blank label.
                    If (name.Length > 0) Then
                        Return name
                    End If
                End If
            End If

            Return m_sType
        End Get
    End Property

    ''' <summary>
    ''' Uses the current culture, and ToString relies on this overload.
    ''' </summary>
    Public ReadOnly Property NameLong As String
        Get
            Return NameLong(CultureInfo.CurrentCulture)
        End Get
    End Property

    ''' <summary>
    ''' Follows the same steps as NameShort(culture), but reads the long-name resource. It returns
    ''' empty for an empty unit, returns the type string when there is no entry or the value is
    ''' empty, and otherwise returns the localized long name.
    ''' </summary>
    Public ReadOnly Property NameLong(ByVal culture As CultureInfo) As String
        Get
            If (String.IsNullOrEmpty(m_sType)) Then
                Return String.Empty
            End If

            If (culture Is Nothing) Then
                culture = CultureInfo.CurrentCulture
            End If

            If (s_typeDictionary IsNot Nothing) Then
                Dim info As UnitInfo = Nothing
                s_typeDictionary.TryGetValue(m_sType.ToUpper(), info)

                If (info IsNot Nothing) Then
                    Dim name = info.NameLongResource.FetchValue(culture)
                    If (name.Length > 0) Then
                        Return name
                    End If
                End If
            End If

            Return m_sType
        End Get
    End Property

    ''' <summary>
    ''' Delegates to UnitsScale, with this unit as the source and the argument as the target. The
    ''' factor itself is determined there.
    ''' </summary>
    Public ReadOnly Property Scale(ByVal unitsConvertTo As Units) As Double
        Get
            Return UnitsScale.Get(Me, unitsConvertTo)
        End Get
    End Property

    ''' <summary>
    ''' Delegates to UnitsOffset in the same direction as Scale, with this unit as the source.
    ''' </summary>
    Public ReadOnly Property Offset(ByVal unitsConvertTo As Units) As Double
        Get
            Return UnitsOffset.Get(Me, unitsConvertTo)
        End Get
    End Property

    ''' <summary>
    ''' Chooses the display precision from the data type first, and from this unit only within some
    ''' branches. The first matching branch wins, so a normalized particle count in "p/ml" gives 2
    ''' even though other particle-count checks come later. Any data type not listed gives 3.
    ''' </summary>
    Public ReadOnly Property DecimalPlaces(ByVal typeData As DataType) As Integer
        Get

            If (typeData.IsNormalizedParticleCount) Then
                ' Equals(Units) compares canonical strings, so this holds for any unit whose alias
                ' resolved to "p/ml".
                If Equals(UnitTypes.ParticlesPerMilliliter) Then
                    Return 2
                Else
                    Return 1
                End If
            ElseIf (typeData.IsIAQMassConcentration()) Then
                Return 6
            ElseIf (typeData.IsParticleCount OrElse typeData.IsDifferentialParticleCount OrElse typeData.IsSummationParticleCount) Then
                Return 0
            ElseIf (typeData.Equals(DataTypes.SampleTime)) Then
                ' Sample time in seconds is shown as whole numbers. Minutes, hours and any other
                ' unit get 3 places.
                If Equals(UnitTypes.Seconds) Then
                    Return 0
                Else
                    Return 3
                End If
            ElseIf (typeData.Equals(DataTypes.AirVelocity)) Then
                Return 2
            ElseIf (typeData.Equals(DataTypes.Temperature) OrElse typeData.Equals(DataTypes.RelativeHumidity)) Then
                Return 3
            ElseIf (typeData.Equals(DataTypes.CalibrationReference)) Then
                Return 1
            ElseIf (typeData.Equals(DataTypes.SampleVolume)) Then
                ' Both branches return 3, so sample volume gets three decimal places in any unit.
                If Equals(UnitTypes.Liters) OrElse Equals(UnitTypes.Milliliters) Then
                    Return 3
                Else
                    Return 3
                End If
            ElseIf (typeData.Equals(DataTypes.ManifoldPosition)) Then
                Return 0
            ElseIf (typeData.Equals(DataTypes.Conductivity)) Then
                ' Conductivity in "µS/cm" gets 3 places, and any other unit gets 2.
                If Equals(UnitTypes.MicroSiemensPerCentimeter) Then
                    Return 3
                Else
                    Return 2
                End If
            Else
                Return 3
            End If


        End Get
    End Property

    ''' <summary>
    ''' Builds a .NET custom numeric format string from DecimalPlaces. For example, 3 places gives
    ''' "0.000" and 0 places gives "0", with no decimal point.
    ''' </summary>
    Public ReadOnly Property DecimalFormat(ByVal typeData As DataType) As String
        Get
            Dim sFormat As New Text.StringBuilder("0")
            If (sFormat Is Nothing) Then
                Return String.Empty
            End If
            Dim nDec = DecimalPlaces(typeData)

            If (nDec > 0) Then
                sFormat.Append(".")
                ' Appends nDec zero characters in one call. Each zero forces a digit, so trailing
                ' zeros are always shown.
                sFormat.Append("0"c, nDec)
            End If

            Return sFormat.ToString()
        End Get
    End Property
#End Region

#Region "Public methods - override  or shadow"
    ''' <summary>
    ''' Returns the localized long name in the current culture. An unknown unit therefore prints its
    ''' raw type string.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return NameLong
    End Function

    ''' <summary>
    ''' Uses the ID, so units that are equal by string always produce equal hashes. All unknown
    ''' units share the hash of UnitTypeID.None, which is allowed, but they compare unequal unless
    ''' their text matches.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return CInt(m_iTypeID)
    End Function

    Public Overloads Function Equals(ByVal unit As Units) As Boolean
        ' Ordinal comparison of canonical strings, with Nothing treated as empty, so a default
        ' Units equals one built from an empty or null string. Aliases are equal after
        ' construction ("pct" equals "%"), but unknown text is case sensitive ("abc" does not
        ' equal "ABC").
        Return String.Equals(If(m_sType, String.Empty), If(unit.m_sType, String.Empty), StringComparison.Ordinal)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' A boxed Units is unboxed and compared by string. Any other type, or Nothing, is unequal.
        If obj IsNot Nothing AndAlso TypeOf obj Is Units Then
            Return Equals(CType(obj, Units))
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Immutable record shared by all aliases of one unit. It holds the canonical string and the
    ''' resources that NameShort and NameLong resolve per culture.
    ''' </summary>
    Private Class UnitInfo
        Public ReadOnly TypeString As String
        Public ReadOnly NameLongResource As Resource(Of String)
        Public ReadOnly NameShortResource As Resource(Of String)

        Public Sub New(sUnitType As String, resNameLong As Resource(Of String), resNameShort As Resource(Of String))
            Me.TypeString = sUnitType
            Me.NameLongResource = resNameLong
            Me.NameShortResource = resNameShort
        End Sub
    End Class
End Structure

End Namespace
