Imports System.Drawing
Imports DortaTra.Core

Namespace Statuses
  ''' <summary>
  ''' String names identifying each of the possible state types.
  ''' </summary>
  Public Class StateTypeStrings

#Region " Constants "

    ''' <summary>
    ''' No state type info is applicable for this status type.
    ''' </summary>
    Public Const None As String = ""

    ''' <summary>
    ''' State type used to define a collection of sub-states whose state types as
    ''' a collection define the state of the parent object.
    ''' </summary>
    Public Const CompositeState As String = "CompositeState"

    ''' <summary>
    ''' Each value must match a key in the dictionaries built by StateType's shared constructor, or
    ''' that state gets no localized name and no colors.
    ''' </summary>
    Public Const Alarm As String = "Alarm"
    Public Const Warning As String = "Warning"
    Public Const Normal As String = "Normal"
    Public Const Enabled As String = "Enabled"
    Public Const Running As String = "Running"
    Public Const Starting As String = "Starting"
    Public Const Started As String = "Started"
    Public Const Stopping As String = "Stopping"
    Public Const Stopped As String = "Stopped"
    Public Const Sampling As String = "Sampling"
    Public Const NotSampling As String = "NotSampling"
    Public Const Fault As String = "Fault"
    Public Const DataCollectionError As String = "DataCollectionError"
    Public Const UnackedAlarmsExist As String = "UnackedAlarmsExist"
    Public Const Shutdown As String = "Shutdown"

#End Region 'Constants

#Region " Constructors "

    ''' <summary>
    ''' Private constructor
    ''' </summary>
    Private Sub New()
    End Sub

#End Region 'Constructors

  End Class 'StateTypeStrings

  ''' <summary>
  ''' Enumeration of all possible state types.
  ''' </summary>
  ''' <remarks>
  ''' These state types may be referred to by the StateTypeStrings class, specified
  ''' in the StatusKey structure, etc. Among all the possible status objects
  ''' created by all these possible sources, there are a number of 'state types'.
  ''' Each status object owns exactly one state type. A given state type may be
  ''' owned by multiple status objects.
  ''' </remarks>
  Public Structure StateType

#Region " Fields "

    ''' <summary>
    ''' Always trimmed and never Nothing after construction; equality, hashing and the dictionary
    ''' lookups all use this exact string.
    ''' </summary>
    Private m_sType As String
    ''' <summary>
    ''' Keyed by the exact, case-sensitive type string, e.g. "Alarm"; "alarm" finds nothing.
    ''' </summary>
    Private Shared s_colResourceNames As Dictionary(Of String, Global.Bribelio.Core.Resources.Resource(Of String))
    ''' <summary>
    ''' Only some state types have an entry; the rest fall back to StatusColors.Empty.
    ''' </summary>
    Private Shared s_colStatusColors As Dictionary(Of String, StatusColors)

#End Region 'Fields

#Region " Constructors & Initializers "

    ''' <summary>
    ''' Create the object given its string type.
    ''' </summary>
    Public Sub New(ByVal sStateType As String)
      ' Nothing becomes the empty string, so New StateType(Nothing) equals StateTypes.None.
      If IsNothing(sStateType) Then
        sStateType = ""
      End If

      ' Trimming makes " Alarm " equal to "Alarm" and lets it find the same name and colors.
      m_sType = sStateType.Trim
    End Sub

    ''' <summary>
    ''' Initialize the static members of this structure.
    ''' </summary>
    Shared Sub New()
      'Initialize the resource names collection.
      s_colResourceNames = New Dictionary(Of String, Global.Bribelio.Core.Resources.Resource(Of String))
      s_colStatusColors = New Dictionary(Of String, StatusColors)

      ' Runs once, before first use of StateType. Dictionary.Add throws on a duplicate key, so
      ' each state string may appear only once here.
      Dim res As Global.Bribelio.Core.Resources.Resource(Of String) = ResourceServices.Strings.FetchResource("StateTypeNone")
      ' The empty string is a real key, so None resolves to a localized name rather than an empty
      ' one.
      s_colResourceNames.Add("", res)
      res = ResourceServices.Strings.FetchResource("StateTypeCompositeState")
      s_colResourceNames.Add("CompositeState", res)
      res = ResourceServices.Strings.FetchResource("StateTypeFault")
      s_colResourceNames.Add("Fault", res)
      res = ResourceServices.Strings.FetchResource("StateTypeAlarm")
      s_colResourceNames.Add("Alarm", res)
      res = ResourceServices.Strings.FetchResource("StateTypeWarning")
      s_colResourceNames.Add("Warning", res)
      res = ResourceServices.Strings.FetchResource("StateTypeNormal")
      s_colResourceNames.Add("Normal", res)
      res = ResourceServices.Strings.FetchResource("StateTypeEnabled")
      s_colResourceNames.Add("Enabled", res)
      res = ResourceServices.Strings.FetchResource("StateTypeStopping")
      s_colResourceNames.Add("Stopping", res)
      res = ResourceServices.Strings.FetchResource("StateTypeStopped")
      s_colResourceNames.Add("Stopped", res)
      res = ResourceServices.Strings.FetchResource("StateTypeStarting")
      s_colResourceNames.Add("Starting", res)
      res = ResourceServices.Strings.FetchResource("StateTypeStarted")
      s_colResourceNames.Add("Started", res)
      res = ResourceServices.Strings.FetchResource("StateTypeRunning")
      s_colResourceNames.Add("Running", res)
      res = ResourceServices.Strings.FetchResource("StateTypeSampling")
      s_colResourceNames.Add("Sampling", res)
      res = ResourceServices.Strings.FetchResource("StateTypeNotSampling")
      s_colResourceNames.Add("NotSampling", res)
      res = ResourceServices.Strings.FetchResource("StateTypeDataCollectionError")
      s_colResourceNames.Add("DataCollectionError", res)
      res = ResourceServices.Strings.FetchResource("StateTypeUnackedAlarmsExist")
      s_colResourceNames.Add("UnackedAlarmsExist", res)
      res = ResourceServices.Strings.FetchResource("StateTypeShutdown")
      s_colResourceNames.Add("Shutdown", res)

      'Red background with a white foreground (text).
      Dim crWhite As Color = Color.White
      ' Arguments are control text, highlight, highlight text: Alarm shows red text, or white text
      ' on a red highlight.
      Dim crWhiteOnRed As New StatusColors(Color.Red, Color.Red, crWhite)
      ' UnackedAlarmsExist shares the Alarm instance, so both always look identical.
      s_colStatusColors.Add("Alarm", crWhiteOnRed)
      s_colStatusColors.Add("UnackedAlarmsExist", crWhiteOnRed)

      '...Black on yellow.
      Dim crBlack As Color = Color.Black
      ' Warning text is DarkKhaki on the normal background; the highlight itself is Yellow.
      Dim crBlackOnYellow As New StatusColors(Color.DarkKhaki, Color.Yellow, crBlack)
      s_colStatusColors.Add("Warning", crBlackOnYellow)

      '...Black on green.
      Dim crBlackOnGreen As New StatusColors(Color.Green, Color.Lime, crBlack)
      s_colStatusColors.Add("Normal", crBlackOnGreen)
      s_colStatusColors.Add("Enabled", crBlackOnGreen)

      '...Black on cyan.
      Dim crBlackOnCyan As New StatusColors(Color.DarkTurquoise, Color.Cyan, crBlack)
      s_colStatusColors.Add("Fault", crBlackOnCyan)
      s_colStatusColors.Add("DataCollectionError", crBlackOnCyan)

      '...White on gray.
      Dim crWhiteOnGray As New StatusColors(Color.DarkGray, Color.DarkGray, crWhite)
      s_colStatusColors.Add("Stopped", crWhiteOnGray)
      s_colStatusColors.Add("Stopping", crWhiteOnGray)
      s_colStatusColors.Add("NotSampling", crWhiteOnGray)
      ' CompositeState, Running, Starting, Started, Sampling and None get no entry and so report
      ' StatusColors.Empty.
      s_colStatusColors.Add("Shutdown", crWhiteOnGray)
    End Sub

#End Region 'Constructors & Initializers

#Region " Properties "

    ''' <summary>
    ''' Read the type as a string.
    ''' </summary>
    Public ReadOnly Property TypeString() As String
      Get
        Return m_sType
      End Get
    End Property

    ''' <summary>
    ''' Convert to the name.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return Me.Name
    End Function

    ''' <summary>
    ''' Get the name of this state type.
    ''' </summary>
    Public ReadOnly Property Name() As String
      Get
        Dim res As Global.Bribelio.Core.Resources.Resource(Of String) = Nothing
        ' On a miss TryGetValue leaves res as Nothing, which selects the fallback below.
        s_colResourceNames.TryGetValue(If(m_sType, String.Empty), res)

        If Not IsNothing(res) Then
          Return res.FetchLocalizedValue
        Else
          ' An unregistered type shows its raw string, e.g. "Custom" stays "Custom".
          Return m_sType
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get the StateColor instance associated with this StateType instance.
    ''' </summary>
    Public ReadOnly Property StatusColors() As StatusColors
      Get
        Dim crColors As StatusColors = Global.DortaTra.DataStructures.Statuses.StatusColors.Empty
        ' TryGetValue sets crColors to Nothing on a miss, so Empty is assigned again here.
        If Not s_colStatusColors.TryGetValue(m_sType, crColors) Then
          crColors = Global.DortaTra.DataStructures.Statuses.StatusColors.Empty
        End If
        Return crColors
      End Get
    End Property

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Determine the hash code.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
      ' Must stay consistent with Equals: both use only the trimmed type string.
      Return If(m_sType, String.Empty).GetHashCode
    End Function

    ''' <summary>
    ''' Define equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal typeState As StateType) As Boolean
      ' String.Equals(String) is ordinal and case-sensitive.
      Return String.Equals(If(m_sType, String.Empty), If(typeState.m_sType, String.Empty))
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      ' Only a boxed StateType can be equal; a plain string with the same text is not.
      If obj IsNot Nothing AndAlso TypeOf obj Is StateType Then
        Return Me.Equals(DirectCast(obj, StateType))
      Else
        Return False
      End If
    End Function

#End Region 'Methods

  End Structure 'StateType

  ''' <summary>
  ''' Static collection of possible state types.
  ''' </summary>
  Public Class StateTypes

    ''' <summary>
    ''' Only shared fields are used, so no instances are created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' No state type info is applicable for this status type.
    ''' </summary>
    Public Shared ReadOnly None As StateType = New StateType("")

    ''' <summary>
    '''   State type used to define a collection of sub-states whose state types as
    '''   a collection define the state of the parent object.
    ''' </summary>
    Public Shared ReadOnly CompositeState As StateType = New StateType("CompositeState")

    ''' <summary>
    ''' Built through the StateType constructor, so each equals any StateType made from the same
    ''' trimmed string.
    ''' </summary>
    Public Shared ReadOnly Alarm As StateType = New StateType("Alarm")
    Public Shared ReadOnly Warning As StateType = New StateType("Warning")
    Public Shared ReadOnly Normal As StateType = New StateType("Normal")
    Public Shared ReadOnly Enabled As StateType = New StateType("Enabled")
    Public Shared ReadOnly Running As StateType = New StateType("Running")
    Public Shared ReadOnly Starting As StateType = New StateType("Starting")
    Public Shared ReadOnly Started As StateType = New StateType("Started")
    Public Shared ReadOnly Stopping As StateType = New StateType("Stopping")
    Public Shared ReadOnly Stopped As StateType = New StateType("Stopped")
    Public Shared ReadOnly Sampling As StateType = New StateType("Sampling")
    Public Shared ReadOnly NotSampling As StateType = New StateType("NotSampling")
    Public Shared ReadOnly Fault As StateType = New StateType("Fault")
    Public Shared ReadOnly DataCollectionError As StateType = New StateType("DataCollectionError")
    Public Shared ReadOnly UnackedAlarmsExist As StateType = New StateType("UnackedAlarmsExist")
    Public Shared ReadOnly Shutdown As StateType = New StateType("Shutdown")

  End Class 'StateTypes

  ''' <summary>
  ''' Colors used to present a state type.
  ''' </summary>
  Public Class StatusColors

#Region " Fields "

    ''' <summary>
    ''' Constant instance that represents an empty style.
    ''' </summary>
    Public Shared ReadOnly Empty As StatusColors = New StatusColors

    ''' <summary>
    ''' Lets callers tell Empty apart from an explicit style whose colors happen to match the
    ''' defaults.
    ''' </summary>
    Private m_bIsEmpty As Boolean

    'Color definitions.
    Private m_crControlText As Color
    Private m_crHighlight As Color
    Private m_crHighlightText As Color

#End Region 'Fields

#Region " Constructors & Initializers "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Protected Sub New()
      ' Only the Empty instance and derived classes reach this constructor.
      m_bIsEmpty = True

      'Initialize defaults in the event the empty
      'style gets a request for the style properties.
      m_crControlText = Color.Black
      ' Defaults give black text on white, so drawing with Empty still produces readable colors.
      m_crHighlight = Color.White
      m_crHighlightText = Color.Black
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(ByVal crControlText As Color, ByVal crHighlight As Color, ByVal crHighlightText As Color)
      m_bIsEmpty = False
      m_crControlText = crControlText
      m_crHighlight = crHighlight
      m_crHighlightText = crHighlightText
    End Sub

#End Region 'Constructors & Initializers

#Region " Methods "

    Public Function IsEmpty() As Boolean
      Return m_bIsEmpty
    End Function

    Public Function IsNotEmpty() As Boolean
      Return Not m_bIsEmpty
    End Function

#End Region 'Methods

#Region " Properties "

    ''' <summary>
    ''' The color of the text in standard settings.
    ''' </summary>
    Public ReadOnly Property ControlText() As Color
      Get
        Return m_crControlText
      End Get
    End Property

    ''' <summary>
    ''' The color of the control area to indicate the status yet not intrude upon the text.
    ''' </summary>
    Public ReadOnly Property Highlight() As Color
      Get
        Return m_crHighlight
      End Get
    End Property

    ''' <summary>
    ''' The color of the text in highlighted settings.
    ''' </summary>
    Public ReadOnly Property HighlightText() As Color
      Get
        Return m_crHighlightText
      End Get
    End Property

#End Region 'Properties

  End Class 'StatusColors

End Namespace
