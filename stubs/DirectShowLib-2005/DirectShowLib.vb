' Stand-in for DirectShowLib-2005 (Windows' DirectShow): there is no camera here. The one video
' input device, "Kamera", is there while the folder /tmp/wincontrol-camera is; its frames are the
' newest picture in that folder (black while there is none), 640 x 480 RGB24, bottom-up as
' DirectShow delivers them, ten a second. Only the members that the program calls.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class FilterCategory
    Public Shared ReadOnly VideoInputDevice As New Guid("860bb310-5d01-11d0-bd3b-00a0c911ce86")
End Class

Public Class MediaType
    Public Shared ReadOnly Video As New Guid("73646976-0000-0010-8000-00aa00389b71")
End Class

Public Class MediaSubType
    Public Shared ReadOnly RGB24 As New Guid("e436eb7d-524f-11ce-9f53-0020af0ba770")
End Class

Public Class FormatType
    Public Shared ReadOnly VideoInfo As New Guid("05589f80-c356-11ce-bf01-00aa0055595a")
End Class

Public Class PinCategory
    Public Shared ReadOnly Capture As New Guid("fb6c4281-0353-11d1-905f-0000c0cc16ba")
End Class

Public Class DsDevice
    Private Const Folder As String = "/tmp/wincontrol-camera"
    Public ReadOnly Property Name As String = "Kamera"
    ''' <summary>The moniker that names the device: here the folder of its pictures.</summary>
    Public ReadOnly Property Mon As String = Folder

    ''' <summary>
    ''' Any category other than video input devices gives an empty array here, where DirectShowLib
    ''' lists the system's devices of that category, such as audio inputs.
    ''' </summary>
    Public Shared Function GetDevicesOfCat(ByVal Category As Guid) As DsDevice()
        If Category = FilterCategory.VideoInputDevice AndAlso IO.Directory.Exists(Folder) Then Return {New DsDevice}
        Return {}
    End Function
End Class

Public Class DsError
    Public Shared Sub ThrowExceptionForHR(ByVal hr As Integer)
        If hr < 0 Then Marshal.ThrowExceptionForHR(hr)
    End Sub
End Class

Public Class DsUtils
    Public Shared Sub FreeAMMediaType(ByVal mt As AMMediaType)
        If mt.formatPtr <> IntPtr.Zero Then Marshal.FreeCoTaskMem(mt.formatPtr)
        mt.formatPtr = IntPtr.Zero
        mt.formatSize = 0
    End Sub
End Class

<StructLayout(LayoutKind.Sequential)>
Public Class AMMediaType
    Public majorType As Guid
    Public subType As Guid
    Public formatType As Guid
    Public formatSize As Integer
    Public formatPtr As IntPtr
End Class

<StructLayout(LayoutKind.Sequential)>
Public Structure BitmapInfoHeader
    Public Width As Integer
    Public Height As Integer
End Structure

''' <summary>
''' Only the bitmap's width and height are laid out here; DirectShowLib's VideoInfoHeader also
''' carries source and target rectangles, bit rates and frame time ahead of its bitmap header, so
''' Marshal.SizeOf and the field offsets differ.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Class VideoInfoHeader
    Public BmiHeader As BitmapInfoHeader
End Class

Public Interface IBaseFilter
End Interface

Public Interface IMediaSample
End Interface

Public Interface ISampleGrabberCB
    Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer
    Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer
End Interface

Public Interface ISampleGrabber
    Function SetMediaType(ByVal pmt As AMMediaType) As Integer
    Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer
    Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer
End Interface

Public Interface IFilterGraph2
    Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer
    Function AddSourceFilterForMoniker(ByVal pMoniker As String, ByVal pCtx As Object, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer
End Interface

Public Interface IMediaControl
    Function Run() As Integer
    Function [Stop]() As Integer
End Interface

Public Interface ICaptureGraphBuilder2
    Function SetFiltergraph(ByVal pfg As IFilterGraph2) As Integer
    Function RenderStream(ByVal PinCategory As Guid, ByVal MediaType As Guid, ByVal pSource As Object, ByVal pfCompressor As IBaseFilter, ByVal pfRenderer As IBaseFilter) As Integer
End Interface

''' <summary>The device's source filter: the newest picture of its folder, as a frame.</summary>
Friend Class VideoSource
    Implements IBaseFilter
    Public Const Width As Integer = 640
    Public Const Height As Integer = 480
    Private ReadOnly Folder As String
    Private Shown As String
    Private ReadOnly Frame(Width * Height * 3 - 1) As Byte

    Public Sub New(ByVal Folder As String)
        Me.Folder = Folder
    End Sub

    ''' <summary>The frame, drawn again when the newest picture has changed; one that cannot be read leaves the frame as it was.</summary>
    Public Function NextFrame() As Byte()
        Dim Newest As IO.FileInfo = New IO.DirectoryInfo(Folder).GetFiles().OrderByDescending(Function(F) F.LastWriteTimeUtc).FirstOrDefault
        Dim Key As String = If(Newest Is Nothing, "", Newest.FullName & Newest.LastWriteTimeUtc.Ticks)
        If Key = Shown Then Return Frame
        Using Picture As New Bitmap(Width, Height, PixelFormat.Format24bppRgb), Canvas As Graphics = Graphics.FromImage(Picture)
            Canvas.Clear(Color.Black)
            If Newest IsNot Nothing Then
                Using Image As Image = Image.FromFile(Newest.FullName)
                    Canvas.DrawImage(Image, 0, 0, Width, Height)
                End Using
            End If
            Picture.RotateFlip(RotateFlipType.RotateNoneFlipY)
            Dim Data As BitmapData = Picture.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Marshal.Copy(Data.Scan0, Frame, 0, Frame.Length)
            Picture.UnlockBits(Data)
        End Using
        Shown = Key
        Return Frame
    End Function
End Class

Public Class SampleGrabber
    Implements ISampleGrabber, IBaseFilter
    Friend Source As VideoSource
    Friend Callback As ISampleGrabberCB
    Friend Asked As Guid

    Public Function SetMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.SetMediaType
        Asked = pmt.subType
        Return 0
    End Function

    Public Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.GetConnectedMediaType
        If Source Is Nothing Then Return &H80040209 ' VFW_E_NOT_CONNECTED
        pmt.majorType = MediaType.Video
        pmt.subType = MediaSubType.RGB24
        pmt.formatType = FormatType.VideoInfo
        Dim Header As New VideoInfoHeader
        Header.BmiHeader.Width = VideoSource.Width
        Header.BmiHeader.Height = VideoSource.Height
        pmt.formatSize = Marshal.SizeOf(Header)
        pmt.formatPtr = Marshal.AllocCoTaskMem(pmt.formatSize)
        Marshal.StructureToPtr(Header, pmt.formatPtr, False)
        Return 0
    End Function

    ''' <summary>Frames go to BufferCB (WhichMethodToCallback 1, the one the program asks for).</summary>
    Public Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer Implements ISampleGrabber.SetCallback
        ' WhichMethodToCallback is ignored: frames always go to BufferCB, even for 0, which in
        ' DirectShow selects SampleCB.
        Callback = pCallback
        Return 0
    End Function
End Class

Public Class CaptureGraphBuilder2
    Implements ICaptureGraphBuilder2
    Private Graph As IFilterGraph2

    Public Function SetFiltergraph(ByVal pfg As IFilterGraph2) As Integer Implements ICaptureGraphBuilder2.SetFiltergraph
        Graph = pfg
        Return 0
    End Function

    ''' <summary>Connects the device's capture pin, which offers RGB24 video only, to the grabber.</summary>
    Public Function RenderStream(ByVal PinCategory As Guid, ByVal MediaType As Guid, ByVal pSource As Object, ByVal pfCompressor As IBaseFilter, ByVal pfRenderer As IBaseFilter) As Integer Implements ICaptureGraphBuilder2.RenderStream
        ' Only a SampleGrabber as renderer and this stub's own source filter connect here;
        ' DirectShow's builder also takes other renderers, or none, and inserts the filters needed
        ' between them.
        Dim Grabber As SampleGrabber = TryCast(pfRenderer, SampleGrabber)
        If Graph Is Nothing OrElse Grabber Is Nothing OrElse Not TypeOf pSource Is VideoSource OrElse PinCategory <> DirectShowLib.PinCategory.Capture OrElse MediaType <> DirectShowLib.MediaType.Video _
            OrElse (Grabber.Asked <> Guid.Empty AndAlso Grabber.Asked <> MediaSubType.RGB24) Then Return &H80040217 ' VFW_E_CANNOT_CONNECT
        Grabber.Source = pSource
        Return 0
    End Function
End Class

''' <summary>Runs the graph: a thread hands each connected grabber's callback the device's frame ten times a second.</summary>
Public Class FilterGraph
    Implements IFilterGraph2, IMediaControl
    Private ReadOnly Filters As New List(Of IBaseFilter)
    Private Pump As Threading.Thread
    Private Running As Boolean

    Public Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer Implements IFilterGraph2.AddFilter
        Filters.Add(pFilter)
        Return 0
    End Function

    Public Function AddSourceFilterForMoniker(ByVal pMoniker As String, ByVal pCtx As Object, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer Implements IFilterGraph2.AddSourceFilterForMoniker
        ' The name in lpcwstrFilterName is ignored, and the moniker is a folder path string rather
        ' than a COM IMoniker.
        ppFilter = New VideoSource(pMoniker)
        Filters.Add(ppFilter)
        Return 0
    End Function

    Public Function Run() As Integer Implements IMediaControl.Run
        If Running Then Return 0
        Running = True
        Pump = New Threading.Thread(AddressOf Deliver) With {.IsBackground = True}
        Pump.Start()
        Return 0
    End Function

    Public Function [Stop]() As Integer Implements IMediaControl.Stop
        Running = False
        If Pump IsNot Nothing Then Pump.Join()
        Return 0
    End Function

    Private Sub Deliver()
        Dim Buffer As IntPtr = Marshal.AllocCoTaskMem(VideoSource.Width * VideoSource.Height * 3)
        Dim Started As Date = DateTime.Now
        Try
            Do While Running
                For Each Grabber As SampleGrabber In Filters.OfType(Of SampleGrabber).Where(Function(G) G.Source IsNot Nothing AndAlso G.Callback IsNot Nothing)
                    ' As through COM, an error in the picture or in the callback does not end the stream.
                    Try
                        Dim Frame As Byte() = Grabber.Source.NextFrame()
                        Marshal.Copy(Frame, 0, Buffer, Frame.Length)
                        Grabber.Callback.BufferCB((DateTime.Now - Started).TotalSeconds, Buffer, Frame.Length)
                    Catch ex As Exception
                    End Try
                Next
                Threading.Thread.Sleep(100)
            Loop
        Finally
            Marshal.FreeCoTaskMem(Buffer)
        End Try
    End Sub
End Class
