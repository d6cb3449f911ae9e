Imports DortaTra.Core

Namespace ImageLists
    ''' <summary>
    ''' Creates a 48 x 48 image list of instrument pictures. Index 0 is the generic instrument,
    ''' shown for any model that has no picture of its own.
    ''' </summary>
    Public Class Instruments
        ''' <summary>
        ''' Filled once by the shared constructor, the first time the class is used, and then shared
        ''' by every caller; each image is held at 48 x 48.
        ''' </summary>
        Public Shared ReadOnly ImageList_48x48 As New ImageList

        Private Sub New()
            ' Do not allow this class to be constructed.
        End Sub

        ''' <summary>
        ''' The call order fixes the ImageIndex values.
        ''' </summary>
        Shared Sub New()
            ' If any step throws, the exception is only logged and the remaining adds are skipped,
            ' so the list holds just the images added before the failure.
            Try
                ' Depth and size are set before any image is added, so every picture is stored at
                ' 32-bit colour and 48 x 48.
                ImageList_48x48.ColorDepth = ColorDepth.Depth32Bit
                ImageList_48x48.ImageSize = New Size(48, 48)

                ' Index 0, the generic picture, which GetImageIndexFrom returns for Nothing, an
                ' empty name or a name no test matches.
                ImageList_48x48.Images.Add(Images.RealTimeStatusInstrumentOther)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorHandheld3013_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorHandheld3016_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorSolair1100_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorSolair3100_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorSolair3200_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorNanoCount50_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorNanoCount50Plus_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemoteLpc_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote1100LD_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote1104_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote3014_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote3014I_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote3014P_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote5104P_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote5104PN_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRemote5104V_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorAmcManifoldController_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorManifoldController_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorMiniManifold_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorMiniMultiplexer_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorRAC_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorToc_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorApexR5_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorApexRXP_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorApexZ3_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorPeak_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentLorledorVertex_48x48)
                ImageList_48x48.Images.Add(Images.InstrumentICPDas7017_48x48)
                ' The last add gets index 29; adding, removing or reordering a line here shifts
                ' every later index, so ImageIndex must change with it.
                ImageList_48x48.Images.Add(Images.InstrumentICPDas7045_48x48)
            Catch e As Exception
                ' Only logged, as for the other image lists.
                Logging.DiagnosticServices.Log(e)
            End Try
        End Sub

        ''' <summary>
        ''' Values follow the Images.Add order in the shared constructor.
        ''' </summary>
        Public Class ImageIndex
            ''' <summary>
            ''' Each constant equals the position of its Images.Add call, from 0 for the generic
            ''' picture to 29 for the last one.
            ''' </summary>
            Public Const Other As Integer = 0
            Public Const Handheld3013 As Integer = 1
            Public Const Handheld3016 As Integer = 2
            Public Const Solair1100 As Integer = 3
            Public Const Solair3100 As Integer = 4
            Public Const Solair3200 As Integer = 5
            Public Const NanoCount50 As Integer = 6
            Public Const NanoCount50Plus As Integer = 7
            Public Const RemoteLpc As Integer = 8
            Public Const Remote1100LD As Integer = 9
            Public Const Remote1104 As Integer = 10
            Public Const Remote3014 As Integer = 11
            Public Const Remote3014I As Integer = 12
            Public Const Remote3014P As Integer = 13
            Public Const Remote5104P As Integer = 14
            Public Const Remote5104PN As Integer = 15
            Public Const Remote5104V As Integer = 16
            Public Const AmcManifoldController As Integer = 17
            Public Const ManifoldController As Integer = 18
            Public Const MiniManifold As Integer = 19
            Public Const MiniMultiplexer As Integer = 20
            Public Const RAC As Integer = 21
            Public Const Toc As Integer = 22
            Public Const ApexR5 As Integer = 23
            Public Const ApexRXP As Integer = 24
            Public Const ApexZ3 As Integer = 25
            Public Const Peak As Integer = 26
            Public Const Vertex As Integer = 27
            Public Const ICPDas7017 As Integer = 28
            Public Const ICPDas7045 As Integer = 29

            Private Sub New()
                ' Do not allow this class to be constructed.
            End Sub
        End Class

        ''' <summary>
        ''' Picks the picture from the model name, tested in lower case without spaces, the first
        ''' matching test winning. Nothing, or a name no test matches, gives Other (0).
        ''' </summary>
        Public Shared Function GetImageIndexFrom(ByVal sModel As String) As Integer
            ' Nothing and empty names return before ToLowerInvariant would be called on them.
            If String.IsNullOrEmpty(sModel) Then
                Return ImageIndex.Other
            End If

            ' Case and spaces are dropped so the tests match any spelling style, e.g. "Solair
            ' 3100" becomes "solair3100".
            Dim sName As String = sModel.ToLowerInvariant().Replace(" ", String.Empty)

            ' These two numbers are tested first, so a name holding either one wins over every
            ' word test below.
            If sName.Contains("7017") Then
                Return ImageIndex.ICPDas7017
            ElseIf sName.Contains("7045") Then
                Return ImageIndex.ICPDas7045
            ElseIf sName.Contains("handheld") OrElse sName.Contains("hh") Then
                If sName.Contains("3013") Then Return ImageIndex.Handheld3013
                Return ImageIndex.Handheld3016
            ElseIf sName.Contains("solair") Then
                ' "110" is tested before "200", so "solair1100" gives Solair1100, "solair3200"
                ' gives Solair3200, and "solair3100" matches neither test and falls through to
                ' Solair3100.
                If sName.Contains("110") Then Return ImageIndex.Solair1100
                If sName.Contains("200") OrElse sName.Contains("350") Then Return ImageIndex.Solair3200
                Return ImageIndex.Solair3100
            ElseIf sName.Contains("nanocount") Then
                If sName.Contains("+") OrElse sName.Contains("plus") Then Return ImageIndex.NanoCount50Plus
                Return ImageIndex.NanoCount50
            ElseIf sName.Contains("remote") Then
                ' The order of these tests matters. "ld" comes before "110", so "remote1100ld"
                ' gives Remote1100LD and not Remote1104.
                If sName.Contains("lpc") Then Return ImageIndex.RemoteLpc
                If sName.Contains("ld") Then Return ImageIndex.Remote1100LD
                If sName.Contains("110") Then Return ImageIndex.Remote1104
                ' "4pn" is tested before "5104p" and "4p": "remote5104pn" contains "5104p" and
                ' would otherwise get the 5104P picture.
                If sName.EndsWith("4pn") Then Return ImageIndex.Remote5104PN
                If sName.Contains("5104p") Then Return ImageIndex.Remote5104P
                If sName.EndsWith("4v") Then Return ImageIndex.Remote5104V
                ' Only reached when no earlier test matched, e.g. "remote3014p" does not end in
                ' "4pn" or "4v" and has no "5104p", so it gives Remote3014P.
                If sName.EndsWith("4p") Then Return ImageIndex.Remote3014P
                If sName.EndsWith("4i") Then Return ImageIndex.Remote3014I
                ' A remote name that ends in none of the tested suffixes, e.g. "remote3014", takes
                ' the plain 3014 picture.
                Return ImageIndex.Remote3014
            ElseIf sName.Contains("amc") Then
                Return ImageIndex.AmcManifoldController
            ElseIf sName.Contains("manifold") Then
                ' "mini" or "6pt" picks the small manifold; any other manifold name gets the
                ' controller picture.
                If sName.Contains("mini") OrElse sName.Contains("6pt") Then Return ImageIndex.MiniManifold
                Return ImageIndex.ManifoldController
            ElseIf sName.Contains("multiplexer") OrElse sName.Contains("mux") Then
                Return ImageIndex.MiniMultiplexer
            ElseIf sName.Contains("rac") OrElse sName.Contains("neptune") Then
                Return ImageIndex.RAC
            ElseIf sName.Contains("toc") Then
                Return ImageIndex.Toc
            ElseIf sName.Contains("apexr") Then
                If sName.EndsWith("p") Then Return ImageIndex.ApexRXP
                Return ImageIndex.ApexR5
            ElseIf sName.Contains("apexz") Then
                Return ImageIndex.ApexZ3
            ElseIf sName.Contains("peak") OrElse sName.Contains("apexp") Then
                Return ImageIndex.Peak
            ElseIf sName.Contains("vertex") Then
                Return ImageIndex.Vertex
            End If

            ' A name that no branch matched falls through to the generic picture, the same result
            ' as for Nothing or an empty name.
            Return ImageIndex.Other
        End Function
    End Class
End Namespace
