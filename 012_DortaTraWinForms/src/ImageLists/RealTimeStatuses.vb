' Builds one shared 16 x 16 image list of status icons the first time the class is used, and gives
' callers the arithmetic to find any image in it. The shared constructor turns two overlay icons
' into texture brushes. AddIcon then appends, for each status icon, the plain image, the same
' image painted with the disabled overlay, and the image painted with the error overlay. Each icon
' therefore takes three consecutive slots, so ImageIndex holds base slots as multiples of three,
' Overlay supplies the offset inside a group, and GetOverlayedImageIndex adds the two. The AddIcon
' call order and the ImageIndex multipliers must stay in step.
Imports DortaTra.Core

Namespace ImageLists
    ''' <summary>
    ''' Creates a 16 x 16 image list of real-time status icons, each followed by a disabled and an error overlay variant.
    ''' </summary>
    Public Class RealTimeStatuses
        ''' <summary>
        ''' Filled only by the shared constructor; when construction finishes without error it holds
        ''' 29 groups of three, 87 images in total.
        ''' </summary>
        Public Shared ReadOnly ImageList_16x16 As New ImageList

        Private Sub New()
            ' Do not allow class to be constructed.
        End Sub

        ''' <summary>
        ''' Runs once, before any shared member is first used. Both overlays are scaled to 16 x 16
        ''' first, so one brush tile covers exactly one image, starting at its top-left corner.
        ''' </summary>
        Shared Sub New()
            Dim ico As Icon

            Dim texBrClear As TextureBrush = Nothing
            Dim texBrError As TextureBrush = Nothing

            Try
                ' New Icon(icon, 16, 16) picks the image inside the icon closest to that size.
                ' Both brushes are built before the first AddIcon call because every group needs
                ' both overlays.
                ico = Icons.RealTimeStatusOverlayDisabled
                ico = New Icon(ico, 16, 16)
                texBrClear = New TextureBrush(ico.ToBitmap)

                ico = Icons.RealTimeStatusOverlayError
                ico = New Icon(ico, 16, 16)
                texBrError = New TextureBrush(ico.ToBitmap)

                ' 32-bit depth keeps the alpha channel, so icon transparency and the blended
                ' overlay results are stored as drawn.
                ImageList_16x16.ColorDepth = ColorDepth.Depth32Bit
                ImageList_16x16.ImageSize = New Size(16, 16)

                ' Computer
                AddIcon(Icons.RealTimeStatusComputer, texBrClear, texBrError)

                ' Serial or Ethernet connection
                AddIcon(Icons.RealTimeStatusConnectionSerial, texBrClear, texBrError)
                AddIcon(Icons.RealTimeStatusConnectionEthernet, texBrClear, texBrError)

                ' LORLEDOR instruments
                AddIcon(Icons.RealTimeStatusInstrumentOther, texBrClear, texBrError)
                ' From here on, each call's position fixes its base index. This handheld icon is
                ' the fifth group, so its images sit at 12, 13 and 14, which matches
                ' InstrumentLorledorHandheld = 4 * 3. Inserting or reordering a call shifts every
                ' later group.
                AddIcon(Icons.InstrumentLorledorHandheld3016, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorMiniManifold, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorManifoldController, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote1104, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote3014, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote3014I, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote3014P, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorSolair1100, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorSolair3100, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorAmcManifoldController, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorMiniMultiplexer, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorSolair3200, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorNanoCount50, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote5104PN, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRemote1100LD, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorNanoCount50Plus, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorRAC, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorToc, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorApexR5, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorApexZ3, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorApexRXP, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorPeak, texBrClear, texBrError)
                AddIcon(Icons.InstrumentLorledorVertex, texBrClear, texBrError)

                ' ICP DAS
                AddIcon(Icons.InstrumentICPDas7017, texBrClear, texBrError)
                AddIcon(Icons.InstrumentICPDas7045, texBrClear, texBrError)
            Catch e As Exception
                ' Any failure, including a missing resource, is logged and swallowed. The list
                ' then holds only the groups added so far, and the indices of later groups point
                ' past its end.
                Logging.DiagnosticServices.Log(e)
            Finally
                ' The brushes are only needed while AddIcon paints. They are released here on both
                ' the success and the failure path, and the Nothing checks cover a failure that
                ' happens before either brush was created.
                If texBrClear IsNot Nothing Then
                    texBrClear.Dispose()
                End If

                If texBrError IsNot Nothing Then
                    texBrError.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Appends one three-image group for iconBuf: plain, then disabled-overlaid, then
        ''' error-overlaid, in the order the Overlay values 0, 1 and 2 assume. Each overlaid copy is
        ''' a fresh bitmap taken from the resized icon, so painting one variant never touches the
        ''' other variant or the plain image.
        ''' </summary>
        Private Shared Sub AddIcon(ByVal iconBuf As Icon, ByVal brOverlayDisabled As TextureBrush, ByVal brOverlayError As TextureBrush)
            Dim bmp As Bitmap
            Dim g As Graphics

            iconBuf = New Icon(iconBuf, 16, 16)
            ImageList_16x16.Images.Add(iconBuf)

            ' A Nothing brush skips that variant, which would shorten the group below three images
            ' and shift every later index. The shared constructor only reaches AddIcon after both
            ' brushes exist.
            If brOverlayDisabled IsNot Nothing Then
                bmp = iconBuf.ToBitmap
                g = Graphics.FromImage(bmp)
                If g IsNot Nothing Then
                    ' The texture brush tiles the overlay bitmap over the full 16 x 16 bounds.
                    ' Drawing blends over the existing pixels, so wherever the overlay is
                    ' transparent the icon stays visible beneath it.
                    g.FillRectangle(brOverlayDisabled, bmp.GetBounds(GraphicsUnit.Pixel))
                    ImageList_16x16.Images.Add(bmp)
                    g.Dispose()
                End If
            End If

            If brOverlayError IsNot Nothing Then
                bmp = iconBuf.ToBitmap
                g = Graphics.FromImage(bmp)
                If g IsNot Nothing Then
                    g.FillRectangle(brOverlayError, bmp.GetBounds(GraphicsUnit.Pixel))
                    ImageList_16x16.Images.Add(bmp)
                    g.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each value is an offset inside a three-image group and matches the order in which
        ''' AddIcon adds the variants; None leaves the base index unchanged.
        ''' </summary>
        Public Enum Overlay
            None = 0
            Disabled
            [Error]
        End Enum

        ''' <summary>
        ''' Plain addition with no range check, so iImageIndex must be a base index from ImageIndex
        ''' or SS_ImageIndex. Example: ConnectionEthernet is 6, and adding Overlay.Error (2) gives
        ''' 8, the third image of the third group.
        ''' </summary>
        Public Shared Function GetOverlayedImageIndex(ByVal iImageIndex As Integer, ByVal iOverlay As Overlay) As Integer
            Return iImageIndex + iOverlay
        End Function

        Public Class ImageIndex
            ''' <summary>
            ''' The stride between groups; it must equal the number of images AddIcon adds per icon.
            ''' </summary>
            Private Const OverlayCount As Integer = 3 ' None, Disabled, Error.

            Public Const Computer As Integer = (0 * OverlayCount)

            Public Const ConnectionSerial As Integer = (1 * OverlayCount)
            Public Const ConnectionEthernet As Integer = (2 * OverlayCount)

            Public Const InstrumentOther As Integer = (3 * OverlayCount)
            Public Const InstrumentLorledorHandheld As Integer = (4 * OverlayCount)
            ''' <summary>
            ''' Groups 5 and 6 are filled from the mini-manifold icon and the manifold-controller
            ''' icon, in that order.
            ''' </summary>
            Public Const InstrumentLorledorManifoldCtrl6 As Integer = (5 * OverlayCount)
            Public Const InstrumentLorledorManifoldCtrl32 As Integer = (6 * OverlayCount)
            Public Const InstrumentLorledorRemote1104 As Integer = (7 * OverlayCount)
            Public Const InstrumentLorledorRemote3014 As Integer = (8 * OverlayCount)
            Public Const InstrumentLorledorRemote3014i As Integer = (9 * OverlayCount)
            Public Const InstrumentLorledorRemote3014P As Integer = (10 * OverlayCount)
            Public Const InstrumentLorledorSolair1100 As Integer = (11 * OverlayCount)
            Public Const InstrumentLorledorSolair3100 As Integer = (12 * OverlayCount)
            Public Const InstrumentLorledorAmcManifoldCtrl As Integer = (13 * OverlayCount)
            ''' <summary>
            ''' Uses multiplier 9, so it resolves to 27, the same slot as
            ''' InstrumentLorledorRemote3014i, and shows that icon.
            ''' </summary>
            Public Const InstrumentLorledorRemoteLpc0_2 As Integer = (9 * OverlayCount)
            Public Const InstrumentLorledorMiniMultiplexer As Integer = (14 * OverlayCount)

            Public Const InstrumentLorledorSolair3200 As Integer = (15 * OverlayCount)
            Public Const InstrumentLorledorNanoCount50 As Integer = (16 * OverlayCount)
            Public Const InstrumentLorledorRemote5104PN As Integer = (17 * OverlayCount)
            Public Const InstrumentLorledorRemote1100LD As Integer = (18 * OverlayCount)
            Public Const InstrumentLorledorNanoCount50Plus As Integer = (19 * OverlayCount)
            ''' <summary>
            ''' Group 20 holds the images added from Icons.InstrumentLorledorRAC.
            ''' </summary>
            Public Const InstrumentLorledorActiveCountSampler As Integer = (20 * OverlayCount)

            Public Const InstrumentLorledorToc As Integer = (21 * OverlayCount)

            Public Const InstrumentLorledorApexR5 As Integer = (22 * OverlayCount)
            Public Const InstrumentLorledorApexZ3 As Integer = (23 * OverlayCount)
            Public Const InstrumentLorledorApexRXP As Integer = (24 * OverlayCount)
            Public Const InstrumentLorledorPeak As Integer = (25 * OverlayCount)

            Public Const InstrumentLorledorVertex As Integer = (26 * OverlayCount)

            Public Const InstrumentICPDas7017 As Integer = (27 * OverlayCount)
            Public Const InstrumentICPDas7045 As Integer = (28 * OverlayCount)

            Private Sub New()
                ' Do not allow this class to to be constructed.
            End Sub
        End Class

        ''' <summary>
        ''' The ImageIndex constants under the names the real-time status view picks them by.
        ''' </summary>
        Public Class SS_ImageIndex
            ''' <summary>
            ''' Unassigned shows the generic instrument icon, group 3 at index 9.
            ''' </summary>
            Public Const Unassigned As Integer = ImageIndex.InstrumentOther

            Public Const SerialPort As Integer = ImageIndex.ConnectionSerial
            Public Const Ethernet As Integer = ImageIndex.ConnectionEthernet

            Public Const Handheld As Integer = ImageIndex.InstrumentLorledorHandheld
            Public Const Solair110 As Integer = ImageIndex.InstrumentLorledorSolair1100
            Public Const Solair As Integer = ImageIndex.InstrumentLorledorSolair3100
            Public Const Solair350 As Integer = ImageIndex.InstrumentLorledorSolair3200
            Public Const NC As Integer = ImageIndex.InstrumentLorledorNanoCount50
            Public Const NCPlus As Integer = ImageIndex.InstrumentLorledorNanoCount50Plus
            Public Const RemoteLPC As Integer = ImageIndex.InstrumentLorledorRemoteLpc0_2
            Public Const RemoteLD As Integer = ImageIndex.InstrumentLorledorRemote1100LD
            Public Const Remote110 As Integer = ImageIndex.InstrumentLorledorRemote1104
            Public Const Remote4 As Integer = ImageIndex.InstrumentLorledorRemote3014
            Public Const Remote4P As Integer = ImageIndex.InstrumentLorledorRemote3014P
            Public Const Remote4V As Integer = ImageIndex.InstrumentLorledorRemote3014i
            Public Const Remote4PN As Integer = ImageIndex.InstrumentLorledorRemote5104PN
            Public Const AMC As Integer = ImageIndex.InstrumentLorledorAmcManifoldCtrl
            Public Const ManifoldMini As Integer = ImageIndex.InstrumentLorledorManifoldCtrl6
            Public Const Manifold As Integer = ImageIndex.InstrumentLorledorManifoldCtrl32
            Public Const Multiplexer As Integer = ImageIndex.InstrumentLorledorMiniMultiplexer
            ' Both name the active count sampler (RAC).
            Public Const Rac As Integer = ImageIndex.InstrumentLorledorActiveCountSampler
            Public Const Neptune As Integer = ImageIndex.InstrumentLorledorActiveCountSampler
            Public Const ApexR As Integer = ImageIndex.InstrumentLorledorApexR5
            Public Const ApexRp As Integer = ImageIndex.InstrumentLorledorApexRXP
            Public Const ApexZ As Integer = ImageIndex.InstrumentLorledorApexZ3
            Public Const ApexP As Integer = ImageIndex.InstrumentLorledorPeak
            Public Const Vertex As Integer = ImageIndex.InstrumentLorledorVertex
            Public Const LD7017 As Integer = ImageIndex.InstrumentICPDas7017
            Public Const LD7045 As Integer = ImageIndex.InstrumentICPDas7045

            Private Sub New()
                ' Do not allow this class to to be constructed.
            End Sub
        End Class
    End Class
End Namespace
