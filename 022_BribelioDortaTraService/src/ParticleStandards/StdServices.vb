' Finds every concrete StdRules subclass in the executing assembly once, at type initialization,
' and offers them through shared lookups keyed by StandardTypeString. The shared constructor
' creates one instance per class, puts the instances into a StdRulesCollection, and puts their
' type strings into a read-only list in discovery order. The Get helpers and MakeClassLevel look a
' standard up in that collection and hand the work to it, returning empty or Nothing for missing
' input or an unknown standard. The private constructor leaves only shared members.
Imports System.Collections.Specialized
Imports System.Reflection

Namespace ParticleStandards
    Public Class StdServices
        Private Sub New()
            MyBase.New()
        End Sub

        Shared Sub New()
            Dim colStdRules As ArrayList = New ArrayList
            Dim colStdTypeString As StringCollection = New StringCollection

            ' Activator.CreateInstance needs a public parameterless constructor on each match and
            ' throws otherwise. Any exception here, including a duplicate type string rejected by
            ' StdRulesCollection, surfaces as a TypeInitializationException on first use of the
            ' class.
            For Each typeRule As Type In Assembly.GetExecutingAssembly.GetTypes
                If typeRule Is Nothing = False _
                   AndAlso GetType(StdRules).IsAssignableFrom(typeRule) = True _
                   AndAlso typeRule.IsAbstract = False Then
                    Dim rule As StdRules = Activator.CreateInstance(typeRule)

                    If rule Is Nothing = True Then
                        Continue For
                    End If

                    If colStdTypeString Is Nothing = False Then
                        colStdTypeString.Add(rule.StandardTypeString)
                    End If
                    If colStdRules Is Nothing = False Then
                        colStdRules.Add(rule)
                    End If
                End If
            Next

            If colStdTypeString Is Nothing = False Then
                m_colStdTypeStrings = New ObjectModel.ReadOnlyCollection(Of String)(colStdTypeString.Cast(Of String).ToList)
            End If
            If colStdRules Is Nothing = False Then
                m_colStdRules = New StdRulesCollection(colStdRules)
            End If
        End Sub

        Public Shared ReadOnly Property StandardTypeStrings() As ObjectModel.ReadOnlyCollection(Of String)
            Get
                Return m_colStdTypeStrings
            End Get
        End Property
        Private Shared m_colStdTypeStrings As ObjectModel.ReadOnlyCollection(Of String)

        Public Shared ReadOnly Property StandardRules() As StdRulesCollection
            Get
                Return m_colStdRules
            End Get
        End Property
        Private Shared m_colStdRules As StdRulesCollection

        Public Shared Function GetStandardName(ByVal sStandardType As String) As String
            If sStandardType Is Nothing = True Then Return String.Empty
            If sStandardType.Length <= 0 Then Return String.Empty

            ' StandardRules(...) goes through the collection's default Item property, which gives
            ' Nothing for an unknown key.
            Dim rules As StdRules = StdServices.StandardRules(sStandardType)
            If rules Is Nothing = True Then Return String.Empty

            Return rules.StandardName
        End Function

        Public Shared Function GetRoomAirFlowName(
                ByVal sStandardType As String,
                ByVal iAirFlow As RoomAirFlow) _
                As String
            If sStandardType Is Nothing = True Then Return String.Empty
            If sStandardType.Length <= 0 Then Return String.Empty

            Dim rules As StdRules = StdServices.StandardRules(sStandardType)
            If rules Is Nothing = True Then Return String.Empty

            Return rules(iAirFlow)
        End Function

        Public Shared Function GetRoomStatusName(
                ByVal sStandardType As String,
                ByVal iRoomStatus As RoomStatus) _
                As String
            If sStandardType Is Nothing = True Then Return String.Empty
            If sStandardType.Length <= 0 Then Return String.Empty

            Dim rules As StdRules = StdServices.StandardRules(sStandardType)
            If rules Is Nothing = True Then Return String.Empty

            Return rules.RoomStatusName(iRoomStatus)
        End Function

        ''' <summary>
        ''' The CannotClassify and OutOfRange sentinels are matched by their Type strings before any
        ''' standard is looked up. Any other string builds a new object of the same runtime type as
        ''' the first class level in the standard's table, passing the string to its constructor, so
        ''' every class level type needs a public constructor that takes one String.
        ''' </summary>
        Public Shared Function MakeClassLevel(
                ByVal sStandardType As String,
                ByVal sClassLevelType As String) _
                As ClassLevel
            If sClassLevelType Is Nothing = True Then Return Nothing
            If sClassLevelType.Length <= 0 Then Return Nothing

            If ClassLevel.CannotClassify.Type.Equals(sClassLevelType) = True Then _
                    Return ClassLevel.CannotClassify
            If ClassLevel.OutOfRange.Type.Equals(sClassLevelType) = True Then _
                    Return ClassLevel.OutOfRange

            Dim rules As StdRules = StdServices.StandardRules(sStandardType)
            If rules Is Nothing = True Then Return Nothing

            If rules.ConcentrationLimitTable Is Nothing = True Then Return Nothing

            Dim clsLevel As ClassLevel = rules.ConcentrationLimitTable.ClassLevels(0)
            If clsLevel Is Nothing = True Then Return Nothing

            Return CType(Activator.CreateInstance(clsLevel.GetType(), New String() {sClassLevelType}), ClassLevel)
        End Function
    End Class
End Namespace
