' Builds the slash-separated OPC item names under which a data set's readings, units, status,
' alarm and warning limits and faults, and a location's names, are published, all rooted at
' LMS/Inputs/Location NNN/. A data set group builds two base paths once in its constructor: one
' runs through the instrument and channel, and the other stops at the location. Every public
' property appends a fixed leaf name to one of them. The location group does the same with a
' single path. Because the paths are cached, a group built before a configuration change keeps the
' old names until a new group is created.
Imports Bribelio.DortaTra.Opc
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Locations
Imports System.Globalization
Imports System.Text
Namespace OpcServer
  ''' <summary>
  ''' Holds the root and separator shared by the subclasses' path builders. The constructor is
  ''' protected, so instances come only from subclasses.
  ''' </summary>
  Public MustInherit Class OpcDaItemNameGroup
    Protected Const RootName As String = "LMS"
    ''' <summary>
    ''' Appended between branches and after the last one, so each built prefix ends in a separator
    ''' and leaf names are concatenated directly onto it.
    ''' </summary>
    Protected Const BranchSeparatorChar As Char = "/"c

    Protected Sub New()
      ' nop
    End Sub
  End Class

  ''' <summary>
  ''' Item names for one data set. The instrument prefix actually built is LMS/Inputs/Location
  ''' NNN/Instruments/Model (#Serial)/, then an optional Channels/N/, then the data type, then an
  ''' optional Aggregates/Kind/.
  ''' </summary>
  Public Class OpcDaItemNameGroupDataSet ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Data
    Inherits OpcDaItemNameGroup

    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status
    Private Const StatusBranchName As String = "Status"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Alarm
    Private Const AlarmBranchName As String = "Alarm"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Warning
    Private Const WarningBranchName As String = "Warning"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Fault
    Private Const FaultBranchName As String = "Fault"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Fault/Triggered
    Private Const TriggeredBranchName As String = "Triggered"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Fault/Service
    Private Const ServiceBranchName As String = "Service"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Fault/Flow
    Private Const FlowBranchName As String = "Flow"
    ' Inputs/Location xxx/Instrument Model yyy (SN #zzzzz)/DataTypeAbvr/Status/Fault/Laser
    Private Const LaserBranchName As String = "Laser"
    Private Const MessageBranchName As String = "Message"
    Private Const HighLimitValueName As String = "High Limit Value"
    Private Const HighLimitEnabledName As String = "High Limit Enabled"
    Private Const LowLimitValueName As String = "Low Limit Value"
    Private Const LowLimitEnabledName As String = "Low Limit Enabled"
    Private Const NumberName As String = "Number"

    ''' <summary>
    ''' The configuration the paths were built from. It may be Nothing, in which case both prefixes
    ''' below are empty.
    ''' </summary>
    Private m_cfgDataSet As ConfigDataSet
    ''' <summary>
    ''' Cached instrument-based prefix ending in the separator, or String.Empty when the data set or
    ''' its instrument is missing.
    ''' </summary>
    Private m_sInstrumentPath As String
    ''' <summary>
    ''' Cached location-based prefix ending in the separator, or String.Empty under the same
    ''' conditions as the instrument prefix.
    ''' </summary>
    Private m_sLocationPath As String

    ''' <summary>
    ''' Looks the data set up by ID and delegates. If the lookup yields Nothing, both prefixes come
    ''' out empty and every property returns only its leaf, such as Data or Status/Message.
    ''' </summary>
    Public Sub New(iDataSetID As Integer)
      Me.New(DataSetServices.Items(iDataSetID))
    End Sub

    Public Sub New(cfgDataSet As ConfigDataSet)
      ' nop

      ' set member variables
      m_cfgDataSet = cfgDataSet

      ' get item path
      m_sInstrumentPath = BuildInstrumentPath(m_cfgDataSet)
      ' Both prefixes are computed only here, so later changes to the instrument's model or
      ' serial, or to the data set's location, channel or type, are not reflected in these names.
      m_sLocationPath = BuildLocationPath(m_cfgDataSet)
    End Sub

    Public ReadOnly Property Config() As ConfigDataSet
      Get
        Return m_cfgDataSet
      End Get
    End Property

    ''' <summary>
    ''' Worked example: location ID 7, instrument model M with serial 42, channel 2, and a
    ''' non-particle, non-aggregate type named Temp give LMS/Inputs/Location 007/Instruments/M
    ''' (#42)/Channels/2/Temp/Data.
    ''' </summary>
    Public ReadOnly Property InstrumentData() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Data")
      End Get
    End Property

    ''' <summary>
    ''' For the same example this gives LMS/Inputs/Location 007/Temp/Data. Instrument and channel
    ''' are absent, so data sets at one location with the same type and aggregate branch produce
    ''' identical location names.
    ''' </summary>
    Public ReadOnly Property LocationData() As String
      Get
        Return String.Concat(m_sLocationPath, "Data")
      End Get
    End Property

    Public ReadOnly Property InstrumentUnits() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Units")
      End Get
    End Property

    Public ReadOnly Property LocationUnits() As String
      Get
        Return String.Concat(m_sLocationPath, "Units")
      End Get
    End Property

    ''' <summary>
    ''' Status leaves are joined with a literal "/", which is the same character as
    ''' BranchSeparatorChar, so they continue the built prefix consistently.
    ''' </summary>
    Public ReadOnly Property InstrumentStatusMessage() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Message")
      End Get
    End Property

    Public ReadOnly Property LocationStatusMessage() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Message")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusNumber() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Number")
      End Get
    End Property

    Public ReadOnly Property LocationStatusNumber() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Number")
      End Get
    End Property

    ''' <summary>
    ''' Alarm and Warning each expose Triggered plus high and low limit Value and Enabled leaves.
    ''' The instrument and location variants differ only in the prefix.
    ''' </summary>
    Public ReadOnly Property InstrumentStatusAlarmTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Alarm", "/", "Triggered")
      End Get
    End Property

    Public ReadOnly Property LocationStatusAlarmTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Alarm", "/", "Triggered")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusAlarmHighLimitValue() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Alarm", "/", "High Limit Value")
      End Get
    End Property

    Public ReadOnly Property LocationStatusAlarmHighLimitValue() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Alarm", "/", "High Limit Value")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusAlarmHighLimitEnabled() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Alarm", "/", "High Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property LocationStatusAlarmHighLimitEnabled() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Alarm", "/", "High Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusAlarmLowLimitValue() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Alarm", "/", "Low Limit Value")
      End Get
    End Property

    Public ReadOnly Property LocationStatusAlarmLowLimitValue() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Alarm", "/", "Low Limit Value")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusAlarmLowLimitEnabled() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Alarm", "/", "Low Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property LocationStatusAlarmLowLimitEnabled() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Alarm", "/", "Low Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusWarningTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Warning", "/", "Triggered")
      End Get
    End Property

    Public ReadOnly Property LocationStatusWarningTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Warning", "/", "Triggered")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusWarningHighLimitValue() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Warning", "/", "High Limit Value")
      End Get
    End Property

    Public ReadOnly Property LocationStatusWarningHighLimitValue() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Warning", "/", "High Limit Value")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusWarningHighLimitEnabled() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Warning", "/", "High Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property LocationStatusWarningHighLimitEnabled() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Warning", "/", "High Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusWarningLowLimitValue() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Warning", "/", "Low Limit Value")
      End Get
    End Property

    Public ReadOnly Property LocationStatusWarningLowLimitValue() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Warning", "/", "Low Limit Value")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusWarningLowLimitEnabled() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Warning", "/", "Low Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property LocationStatusWarningLowLimitEnabled() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Warning", "/", "Low Limit Enabled")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusFaultTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Fault", "/", "Triggered")
      End Get
    End Property

    Public ReadOnly Property LocationStatusFaultTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Fault", "/", "Triggered")
      End Get
    End Property

    ''' <summary>
    ''' Service, Flow and Laser sit directly under Status/Fault, beside Triggered and Message,
    ''' rather than under their own Triggered node.
    ''' </summary>
    Public ReadOnly Property InstrumentStatusServiceFaultTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Fault", "/", "Service")
      End Get
    End Property

    Public ReadOnly Property LocationStatusServiceFaultTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Fault", "/", "Service")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusFlowFaultTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Fault", "/", "Flow")
      End Get
    End Property

    Public ReadOnly Property LocationStatusFlowFaultTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Fault", "/", "Flow")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusLaserFaultTriggered() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Fault", "/", "Laser")
      End Get
    End Property

    Public ReadOnly Property LocationStatusLaserFaultTriggered() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Fault", "/", "Laser")
      End Get
    End Property

    Public ReadOnly Property InstrumentStatusFaultMessage() As String
      Get
        Return String.Concat(m_sInstrumentPath, "Status", "/", "Fault", "/", "Message")
      End Get
    End Property

    Public ReadOnly Property LocationStatusFaultMessage() As String
      Get
        Return String.Concat(m_sLocationPath, "Status", "/", "Fault", "/", "Message")
      End Get
    End Property

    ''' <summary>
    ''' Sensor leaves exist only under the location prefix, placed directly after the data type and
    ''' any aggregate branch.
    ''' </summary>
    Public ReadOnly Property LocationSensorSerialNumber() As String
      Get
        Return String.Concat(m_sLocationPath, "Sensor Serial Number")
      End Get
    End Property

    Public ReadOnly Property LocationSensorModel() As String
      Get
        Return String.Concat(m_sLocationPath, "Sensor Model")
      End Get
    End Property

    ''' <summary>
    ''' Returns String.Empty when the data set is Nothing or its instrument ID finds no instrument,
    ''' even though the instrument itself does not appear in this path.
    ''' </summary>
    Private Function BuildLocationPath(cfgDataSet As ConfigDataSet) As String
      ' nop

      Dim sb = New StringBuilder()

      ' check for no configuration
      If cfgDataSet Is Nothing OrElse sb Is Nothing Then
        Return String.Empty
      End If

      ' check for no instrument
      If InstrumentServices.Items(cfgDataSet.InstrumentID) Is Nothing Then
        Return String.Empty
      End If

      ' init
      Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture

      ' build path
      sb.Append(RootName)
      sb.Append(BranchSeparatorChar)
      sb.Append("Inputs")
      sb.Append(BranchSeparatorChar)
      ' The ID is zero-padded to three digits with the invariant culture, so 7 becomes 007. IDs of
      ' 1000 or more simply produce more digits.
      sb.Append(String.Concat("Location ", cfgDataSet.LocationID.ToString("000", cultureInfo)))
      sb.Append(BranchSeparatorChar)

      ' add data type sub-branch
      If cfgDataSet.DataType.IsParticle Then
        ' Particle types are named by their size string and other types by their name. Both use
        ' the invariant culture, so item names do not change with the machine's locale.
        sb.Append(cfgDataSet.DataType.ToParticleSizeString(cultureInfo))
      Else
        sb.Append(cfgDataSet.DataType.Name(cultureInfo))
      End If

      sb.Append(BranchSeparatorChar)

      ' add aggregate type sub-branch
      If cfgDataSet.IsAggregateData Then
        ' Aggregate data takes priority: the aggregate type's name forms the sub-branch. The fixed
        ' particle categories below apply only to non-aggregate particle data.
        sb.Append("Aggregates")
        sb.Append(BranchSeparatorChar)
        sb.Append(cfgDataSet.AggregateType.Name(cultureInfo))
        sb.Append(BranchSeparatorChar)
      ElseIf cfgDataSet.DataType.IsParticle Then
        sb.Append("Aggregates")
        sb.Append(BranchSeparatorChar)

        ' The checks run in order and the first true one names the branch. Summation counts are
        ' excluded here so they can reach Summation Counts, unless the differential or IAQ check
        ' matches first. Particle types matching none of the checks fall to Cumulative Normalized
        ' Counts.
        If cfgDataSet.DataType.IsParticleCount AndAlso Not cfgDataSet.DataType.IsSummationParticleCount Then
          sb.Append("Cumulative Counts")
        ElseIf cfgDataSet.DataType.IsDifferentialParticleCount Then
          sb.Append("Cumulative Differential Counts")
        ElseIf cfgDataSet.DataType.IsIAQMassConcentration Then
          sb.Append("IAQ Mass Concentration")
        ElseIf cfgDataSet.DataType.IsSummationParticleCount Then
          sb.Append("Summation Counts")
        Else
          sb.Append("Cumulative Normalized Counts")
        End If

        ' A non-particle, non-aggregate data set adds no sub-branch, so the prefix ends right
        ' after the data type.
        sb.Append(BranchSeparatorChar)
      End If

      ' convert to string
      Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds the same location, data type and aggregate branches as BuildLocationPath, with the
    ''' instrument and optional channel branches inserted between them.
    ''' </summary>
    Private Function BuildInstrumentPath(cfgDataSet As ConfigDataSet) As String
      ' nop

      Dim sb = New StringBuilder()

      ' check for no configuration
      If cfgDataSet Is Nothing OrElse sb Is Nothing Then
        Return String.Empty
      End If

      ' check for no instrument
      Dim cfgInstrument = InstrumentServices.Items(cfgDataSet.InstrumentID)
      If cfgInstrument Is Nothing Then
        Return String.Empty
      End If

      ' init
      Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture

      ' build path
      sb.Append(RootName)
      sb.Append(BranchSeparatorChar)
      sb.Append("Inputs")
      sb.Append(BranchSeparatorChar)
      sb.Append(String.Concat("Location ", cfgDataSet.LocationID.ToString("000", cultureInfo)))
      sb.Append(BranchSeparatorChar)
      sb.Append("Instruments")
      sb.Append(BranchSeparatorChar)
      ' Combines model and serial number into one node; model M with serial 42 gives M (#42).
      sb.Append(cfgInstrument.Model & " " & "(#" & cfgInstrument.SerialNumber & ")")
      sb.Append(BranchSeparatorChar)

      ' add channel sub-branch
      If cfgDataSet.Channel > 1 Then
        ' Channels 0 and 1 add no branch. Channel 2 adds Channels/2/, so only multi-channel data
        ' sets get the extra level.
        sb.Append("Channels")
        sb.Append(BranchSeparatorChar)
        sb.Append(cfgDataSet.Channel.ToString())
        sb.Append(BranchSeparatorChar)
      End If

      ' add data type sub-branch
      If cfgDataSet.DataType.IsParticle Then
        sb.Append(cfgDataSet.DataType.ToParticleSizeString(cultureInfo))
      Else
        sb.Append(cfgDataSet.DataType.Name(cultureInfo))
      End If

      sb.Append(BranchSeparatorChar)

      ' add aggregate type sub-branch
      If cfgDataSet.IsAggregateData Then
        sb.Append("Aggregates")
        sb.Append(BranchSeparatorChar)
        sb.Append(cfgDataSet.AggregateType.Name(cultureInfo))
        sb.Append(BranchSeparatorChar)
      ElseIf cfgDataSet.DataType.IsParticle Then
        sb.Append("Aggregates")
        sb.Append(BranchSeparatorChar)

        ' This ordered category selection matches BuildLocationPath, so both names of one data set
        ' end in the same aggregate branch.
        If cfgDataSet.DataType.IsParticleCount AndAlso Not cfgDataSet.DataType.IsSummationParticleCount Then
          sb.Append("Cumulative Counts")
        ElseIf cfgDataSet.DataType.IsDifferentialParticleCount Then
          sb.Append("Cumulative Differential Counts")
        ElseIf cfgDataSet.DataType.IsIAQMassConcentration Then
          sb.Append("IAQ Mass Concentration")
        ElseIf cfgDataSet.DataType.IsSummationParticleCount Then
          sb.Append("Summation Counts")
        Else
          sb.Append("Cumulative Normalized Counts")
        End If

        sb.Append(BranchSeparatorChar)
      End If

      ' convert to string
      Return sb.ToString
    End Function
  End Class

  ''' <summary>
  ''' Item names for a location's own properties, placed directly under LMS/Inputs/Location NNN/.
  ''' </summary>
  Public Class OpcDaItemNameGroupLocation ' Location xxx
    Inherits OpcDaItemNameGroup

    Private m_cfgLocation As DataStructures.Locations.ConfigLocation
    Private m_sPath As String

    ''' <summary>
    ''' Looks the location up by ID and delegates. If the lookup yields Nothing, the path is empty
    ''' and the names are bare leaves.
    ''' </summary>
    Public Sub New(iLocationID As Integer)
      Me.New(LocationServices.Items(iLocationID))
    End Sub

    Public Sub New(cfgLocation As DataStructures.Locations.ConfigLocation)
      ' nop

      ' set member variables
      m_cfgLocation = cfgLocation

      ' get item path
      m_sPath = BuildPath(m_cfgLocation)
    End Sub

    Public ReadOnly Property Config() As DataStructures.Locations.ConfigLocation
      Get
        Return m_cfgLocation
      End Get
    End Property

    ''' <summary>
    ''' Example: location ID 12 gives LMS/Inputs/Location 012/Long Location Name.
    ''' </summary>
    Public ReadOnly Property LongName() As String
      Get
        Return String.Concat(m_sPath, "Long Location Name")
      End Get
    End Property

    Public ReadOnly Property ShortName() As String
      Get
        Return String.Concat(m_sPath, "Short Location Name")
      End Get
    End Property

    ''' <summary>
    ''' Builds the same first branches as the data set paths, so these names are siblings of that
    ''' location's data-type branches.
    ''' </summary>
    Private Function BuildPath(cfgLocation As DataStructures.Locations.ConfigLocation) As String
      ' nop

      Dim sb = New StringBuilder()

      ' check for no configuration
      If cfgLocation Is Nothing OrElse sb Is Nothing Then
        Return String.Empty
      End If

      Dim cultureInfo As CultureInfo = CultureInfo.InvariantCulture

      ' build path
      sb.Append(RootName)
      sb.Append(BranchSeparatorChar)
      sb.Append("Inputs")
      sb.Append(BranchSeparatorChar)
      sb.Append("Location " + cfgLocation.ID.ToString("000", cultureInfo))
      sb.Append(BranchSeparatorChar)

      ' convert to string
      Return sb.ToString

    End Function
  End Class
End Namespace
