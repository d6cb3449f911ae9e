Imports DortaTra.Core

Namespace ImageLists
    ''' <summary>
    ''' Creates a 16 x 16 and a 32 x 32 image list of alarm group status images.
    ''' </summary>
    Public Class AlarmGroups
        Public Shared ReadOnly ImageList_16x16 As New ImageList
        Public Shared ReadOnly ImageList_32x32 As New ImageList

        Private Sub New()
            ' Do not allow this class to be constructed.
        End Sub

        ''' <summary>
        ''' The order fixes the ImageIndex values: the map shows index 0 when it has no status and
        ''' index 4 when the group reports errors.
        ''' </summary>
        Shared Sub New()
            Try
                ImageList_16x16.ColorDepth = ColorDepth.Depth32Bit
                ImageList_32x32.ColorDepth = ColorDepth.Depth32Bit
                ImageList_16x16.ImageSize = New Size(16, 16)
                ImageList_32x32.ImageSize = New Size(32, 32)

                AddImages(Images.AlarmGroupNormal_16x16, Images.AlarmGroupNormal_32x32)
                AddImages(Images.AlarmGroupWarning_16x16, Images.AlarmGroupWarning_32x32)
                AddImages(Images.AlarmGroupAlarm_16x16, Images.AlarmGroupAlarm_32x32)
                AddImages(Images.AlarmGroupDisabled_16x16, Images.AlarmGroupDisabled_32x32)
                AddImages(Images.AlarmGroupFault_16x16, Images.AlarmGroupFault_32x32)
            Catch e As Exception
                ' Only logged, as for the other image lists.
                Logging.DiagnosticServices.Log(e)
            End Try
        End Sub

        Private Shared Sub AddImages(ByVal image16 As Image, ByVal image32 As Image)
            ImageList_16x16.Images.Add(image16)
            ImageList_32x32.Images.Add(image32)
        End Sub

        ''' <summary>
        ''' Values follow the AddImages call order in the shared constructor.
        ''' </summary>
        Public Class ImageIndex
            Public Const Normal As Integer = 0
            Public Const Warning As Integer = 1
            Public Const Alarm As Integer = 2
            Public Const Disabled As Integer = 3
            Public Const Fault As Integer = 4

            Private Sub New()
                ' Do not allow this class to be constructed.
            End Sub
        End Class

        ''' <summary>
        ''' Any fault status takes the fault image; a status that is neither normal, warning nor
        ''' alarm (none or unknown) takes the disabled image.
        ''' </summary>
        Public Shared Function GetImageIndexFor(ByVal statusAlarm As DortaTra.DataStructures.Alarming.AlarmStatus) As Integer
            If statusAlarm.InFault() Then
                Return ImageIndex.Fault
            End If

            Select Case statusAlarm.ID
                Case DortaTra.DataStructures.Alarming.AlarmStatusID.Normal : Return ImageIndex.Normal
                Case DortaTra.DataStructures.Alarming.AlarmStatusID.Warning : Return ImageIndex.Warning
                Case DortaTra.DataStructures.Alarming.AlarmStatusID.Alarm : Return ImageIndex.Alarm
                Case Else : Return ImageIndex.Disabled
            End Select
        End Function
    End Class
End Namespace
