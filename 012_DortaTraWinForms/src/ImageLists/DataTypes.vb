Imports DortaTra.Core

Namespace ImageLists
    ''' <summary>
    ''' Creates a 16 x 16 and a 32 x 32 image list of data type icons.
    ''' </summary>
    Public Class DataTypes
        Public Shared ReadOnly ImageList_16x16 As New ImageList
        Public Shared ReadOnly ImageList_32x32 As New ImageList

        Private Sub New()
            ' Do not allow this class to be constructed.
        End Sub

        ''' <summary>
        ''' Both lists receive the icons in the same order, so one ImageIndex value selects the
        ''' matching image in either size.
        ''' </summary>
        Shared Sub New()
            Try
                ImageList_16x16.ColorDepth = ColorDepth.Depth32Bit
                ImageList_32x32.ColorDepth = ColorDepth.Depth32Bit
                ImageList_16x16.ImageSize = New Size(16, 16)
                ImageList_32x32.ImageSize = New Size(32, 32)

                AddIcon(Icons.DataTypeUnknown)
                AddIcon(Icons.DataTypeParticleCounts)
                AddIcon(Icons.DataTypeParticleNormalized)
                AddIcon(Icons.DataTypeTemperature)
                AddIcon(Icons.DataTypeRelativeHumidity)
                AddIcon(Icons.DataTypeAirVelocity)
                AddIcon(Icons.DataTypePressure)
                AddIcon(Icons.DataTypeESD)
                AddIcon(Icons.DataTypeSampleTime)
                AddIcon(Icons.DataTypeSampleVolume)
            Catch e As Exception
                ' Only logged, as for the other image lists.
                Logging.DiagnosticServices.Log(e)
            End Try
        End Sub

        Private Shared Sub AddIcon(ByVal iconSource As Icon)
            ImageList_16x16.Images.Add(New Icon(iconSource, 16, 16))
            ImageList_32x32.Images.Add(New Icon(iconSource, 32, 32))
        End Sub

        ''' <summary>
        ''' Values follow the AddIcon call order in the shared constructor.
        ''' </summary>
        Public Class ImageIndex
            Public Const Unknown As Integer = 0
            Public Const ParticleCounts As Integer = 1
            Public Const ParticleNormalized As Integer = 2
            Public Const Temperature As Integer = 3
            Public Const RelativeHumidity As Integer = 4
            Public Const AirVelocity As Integer = 5
            Public Const Pressure As Integer = 6
            Public Const ESD As Integer = 7
            Public Const SampleTime As Integer = 8
            Public Const SampleVolume As Integer = 9

            Private Sub New()
                ' Do not allow this class to be constructed.
            End Sub
        End Class

        ''' <summary>
        ''' Particle types take the counts icon, or the normalized one for concentrations; other
        ''' types are looked up by their type string (TEMP, RH...). Types with no icon of their
        ''' own get Unknown.
        ''' </summary>
        Public Shared Function GetImageIndexFrom(ByVal typeData As DortaTra.DataStructures.DataSets.DataType) As Integer
            If typeData.IsParticle() Then
                If typeData.IsNormalizedParticleCount() OrElse typeData.IsIAQMassConcentration() Then
                    Return ImageIndex.ParticleNormalized
                End If
                Return ImageIndex.ParticleCounts
            End If

            Select Case typeData.TypeString
                Case "TEMP" : Return ImageIndex.Temperature
                Case "RH" : Return ImageIndex.RelativeHumidity
                Case "AIRV" : Return ImageIndex.AirVelocity
                Case "PRES", "DPRS", "VAC" : Return ImageIndex.Pressure
                Case "ESD" : Return ImageIndex.ESD
                Case "STIM" : Return ImageIndex.SampleTime
                Case "SVOL", "LSVOL" : Return ImageIndex.SampleVolume
                Case Else : Return ImageIndex.Unknown
            End Select
        End Function
    End Class
End Namespace
