Namespace Alarming
  ''' <summary>
  ''' Defines the various possible states that an alarm status can be in.
  ''' </summary>
  ''' <remarks>
  ''' Every status object has one state type. Now different statuses objects maintain
  ''' different types of state types at times (sometimes two different status objects
  ''' can have the same state type. Hence, we have a lot of flexibility in how to present
  ''' that data to the user.   UI formats manage the way state that object is represented
  ''' in the UI (i.e. you can associated a color and string message with any state
  ''' type). The same is true with alarm groups. In this manner, alarm groups can nest
  ''' other alarm groups and have that continue indefinitely. In this way, you can have
  ''' a low level alarm group check a few other statuses that define the alarm group.
  ''' Now, since other alarm groups are nested within this parent alarm group, any one
  ''' of the child alarm groups can then fire and the parent alarm group status is defined
  ''' thereby. This allows you to easily construct as many layers in your hierarchy that
  ''' is required and the same process of translating state types to UI formats happens
  ''' throughout. Now, how do you express the state type represented by a collection
  ''' of alarms to the user? In this way, you have 2 levels a data task can advertise
  ''' an alarm group. One level is CompositeStateType which represents a state type of
  ''' an AbstractStatus. An AbstractStatus maintains a collection of Status objects
  ''' not a single status object. Then the parent object can evaluate the state types
  ''' of the abstract status object. Using this strategy, a data task can either advertise
  ''' a collection of status objects and individually convert each state type of each
  ''' status object to a UI format for heterogeneous display, or you can use the Abstract
  ''' status object where you must convert each state type of a collection of state types
  ''' to a UI format for homogeneous display.
  '''
  ''' The CurrentState object can represent the state of an instrument
  ''' nicely. Not at any one point in time is the alarm group aware of all the instruments
  ''' under its control. It just takes the instruments that exist at any given point in
  ''' time, pull out their state types, and then compute their own.
  '''
  ''' What key fields does the status object need to provide the information needed
  ''' to detect duplicates. We can use the parent of the status or the state type as
  ''' an apex since the state type can be used to determine the root parent type that
  ''' indirectly nests the state type. Then you need each agent (such as a data task)
  ''' to use a unique key to differentiate between the individual parents and children.
  ''' This is why we have param1 and param2, (data task id, cahnnel index). This is a
  ''' way that data agents can have multiple unique instrument, etc.
  ''' </remarks>
  Public Enum AlarmStatusID
    ''' <summary>
    ''' The only negative value, below None (0).
    ''' </summary>
    Unknown = -10
    None = 0
    Normal = 10
    Warning = 20
    Alarm = 30
    ''' <summary>
    ''' Each fault value is its plain counterpart plus 40: None 0 becomes FaultNone 40, Normal 10
    ''' becomes FaultNormal 50, Warning 20 becomes FaultWarning 60, Alarm 30 becomes FaultAlarm 70.
    ''' Code that derives one value from the other depends on this fixed offset of 40, so new
    ''' members should keep it and must not reuse these numbers.
    ''' </summary>
    FaultNone = 40
    FaultNormal = 50
    FaultWarning = 60
    FaultAlarm = 70
  End Enum
End Namespace
