Namespace Instrumentation.Drivers
  Public Enum DriverTypeID As Short
    None

    ''' <summary>
    ''' Members without a value follow the previous one: RtLorledorApcCEMS is 8, RtIcpDas7045 is
    ''' 5002.
    ''' </summary>
    RtLorledorApc = 1
    RtLorledorManifoldController
    RtLorledorMiniManifoldController
    RtLorledorAmcManifoldController
    RtLorledorMiniMultiplexer
    RtLorledorActiveCountSampler
    RtLorledorToc
    RtLorledorApcCEMS

    DetectLorledorStar = 1001
    DownloadLorledorStar = 2001

    RtIcpDas7017 = 5001
    RtIcpDas7045

    ' DortaTra.Apex drivers
    RtLorledorApexZ = 6001
  End Enum
End Namespace
