' Holds the video window, capture and per-channel settings and stores them in ISIVideo.xml under
' AppDataPath. The constructor calls ResetVideoSettings to fill defaults and eight channel
' entries. RestoreVideoSettings first migrates an old ini file, then overwrites fields from the
' XML, and SaveVideoSettings writes them back by section and key. Both loop over channel indices 0
' to 7, so they depend on the eight entries the reset creates. Errors go to ExceptionHandler
' instead of propagating, and Option Strict Off lets the untyped results of GetXMLItem and IIf be
' assigned to typed fields.
Option Strict Off
Option Explicit On

Imports ISIServdotNet
Imports System.IO

Public Class clsVideoSettings

    Const ErrModID As String = "clsVideoSettings"
    'Window location and size
    Public WindowWidth As Integer
    Public WindowHeight As Integer
    Public WindowHPos As Integer
    Public WindowVPos As Integer

    'Matrox Settings
    Public UserVideoChan As Short
    Public AlwaysAcquire As Boolean
    'TopMost
    Public AlwaysOnTop As Short
    Public ApplyFilter As Boolean
    Public FastOCR As Boolean
    Public ShowCenter As Boolean
    Public CrosshairSize As Short
    Public CrossHairSize2 As Short
    Public OverrideLED As Boolean
    Public LastOCRFont As String = ""

    ''' <summary>
    ''' The position in this list is the XML key for that channel, so index 3 is saved and read
    ''' under key "3" in each per-channel section.
    ''' </summary>
    Public VChanSettings As New List(Of VChanSetting)

    Public LedNames() As String = {"LED1", "LED2", "LED3", "LED4", "LED5", "LED6", "LED7", "LED8", "LED9", "LED10"}

    'Laser target
    Public TargetX As Integer = 320
    ''' <summary>
    ''' ResetVideoSettings does not touch TargetX and Targety, so they keep these initial values
    ''' until RestoreVideoSettings reads a file.
    ''' </summary>
    Public Targety As Integer = 240

    Public Sub ResetVideoSettings()
        Try
            UserVideoChan = 1

            WindowWidth = 640
            WindowHeight = 480

            WindowHPos = 0
            WindowVPos = 0

            AlwaysAcquire = True
            AlwaysOnTop = 0
            FastOCR = False
            ApplyFilter = True
            OverrideLED = False
            ShowCenter = False
            CrosshairSize = 0
            CrossHairSize2 = 0

            ' Clearing first keeps the list at exactly eight entries even when the reset is called
            ' again after construction.
            VChanSettings.Clear()
            VChanSettings.Add(New VChanSetting("CH 0", 4))
            VChanSettings.Add(New VChanSetting("Align", 2))
            VChanSettings.Add(New VChanSetting("OCR", 3))
            VChanSettings.Add(New VChanSetting("Nozzle", 5))
            VChanSettings.Add(New VChanSetting("CH 4", 4))
            VChanSettings.Add(New VChanSetting("CH 5", 5))
            VChanSettings.Add(New VChanSetting("CH 6", 6))
            VChanSettings.Add(New VChanSetting("CH 7", 7))

        Catch ex As Exception
            ExceptionHandler("ResetVideoSettings", ex, ErrModID)
        End Try
    End Sub

    Public Sub SaveVideoSettings()
        Dim ds As New DataSet
        Dim XmlPath As String = AppDataPath & "\ISIVideo.xml"

        Try

            ' The existing file is loaded first so that sections this method does not set, such as
            ' InitDirs, are written back unchanged. Without one, the settings go into a new file.
            If File.Exists(XmlPath) Then ds.ReadXml(XmlPath, XmlReadMode.Auto)

            SetXMLitem(ds, "General", "Last Font", LastOCRFont)
            SetXMLitem(ds, "General", "FastOCR", FastOCR)
            SetXMLitem(ds, "General", "ApplyFilter", ApplyFilter)
            SetXMLitem(ds, "General", "OverwriteLED", OverrideLED)

            SetXMLitem(ds, "Video Window", "Channel", UserVideoChan)
            SetXMLitem(ds, "Video Window", "wHeight", WindowHeight)
            SetXMLitem(ds, "Video Window", "wWidth", WindowWidth)
            SetXMLitem(ds, "Video Window", "wTop", WindowVPos)
            SetXMLitem(ds, "Video Window", "wLeft", WindowHPos)

            SetXMLitem(ds, "Video Window", "AlwaysAcquire", AlwaysAcquire)
            SetXMLitem(ds, "Video Window", "AlwaysOnTop", AlwaysOnTop)

            SetXMLitem(ds, "Video Window", "CrossHairSize", CrosshairSize)
            ' ShowCenter is stored as 1 or 0 rather than as Boolean text, and RestoreVideoSettings
            ' converts it back into a Boolean.
            SetXMLitem(ds, "Video Window", "CrossHair", IIf(ShowCenter, 1, 0))
            SetXMLitem(ds, "Video Window", "CrossHairSize2", CrossHairSize2)

            SetXMLitem(ds, "Video Window", "TargetX", TargetX)
            SetXMLitem(ds, "Video Window", "TargetY", Targety)

            ' Reads entries 0 to 7 by index. With fewer than eight entries, the index error is
            ' caught below before WriteXml runs, so the file on disk stays unchanged.
            For i As Short = 0 To 7
                SetXMLitem(ds, "Channel", i.ToString, VChanSettings(i).ChanName)
                SetXMLitem(ds, "LedCh", i.ToString, VChanSettings(i).LEDNum)
                SetXMLitem(ds, "GrabDirectionX", i.ToString, IIf(VChanSettings(i).MirrorX, 1, 0))
                SetXMLitem(ds, "GrabDirectionY", i.ToString, IIf(VChanSettings(i).MirrorY, 1, 0))
            Next

            ds.WriteXml(XmlPath)

        Catch ex As Exception
            ExceptionHandler("Save Video Settings", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Migrates a legacy ini file once. The ini is deleted only when INI2XML.Convert reports
    ''' success, so a failed conversion is retried on the next restore.
    ''' </summary>
    Private Sub ConvertQuasiINItoXML(lAppDataPath As String)
        Dim inipath As String = lAppDataPath & "\ISIVideo.ini"
        Dim vXmlFile As String = lAppDataPath & "\ISIVideo.xml"
        ' The check that the XML file does not yet exist means an existing XML file is never
        ' overwritten by the conversion.
        If (IO.File.Exists(inipath)) And (Not IO.File.Exists(vXmlFile)) Then
            If INI2XML.Convert(inipath, vXmlFile) = True Then
                ' if conversion was successfull, means I can delete the QUASI-INI file
                File.Delete(inipath)
            End If
        End If
    End Sub

    Public Sub RestoreVideoSettings()
        Dim ds As New DataSet
        Try
            ConvertQuasiINItoXML(AppDataPath)
            Dim i As Short
            Dim mPath As String = AppDataPath & "\ISIVideo.xml"

            ' With no settings file, every field keeps its current value, which after construction
            ' is the ResetVideoSettings default.
            If Not File.Exists(mPath) Then
                Exit Sub
            End If

            ds.ReadXml(mPath, XmlReadMode.Auto)

            LastOCRFont = GetXMLItem(ds, "General", "Last Font", "", True)
            FastOCR = GetXMLItem(ds, "General", "FastOCR", True, True)
            ApplyFilter = GetXMLItem(ds, "General", "ApplyFilter", False, True)
            OverrideLED = GetXMLItem(ds, "General", "overwriteLED", False, True)

            'load the varaibles
            UserVideoChan = GetXMLItem(ds, "Video Window", "Channel", 1S, True)
            ' These fallbacks are not the ResetVideoSettings values: a file without wHeight gives
            ' 600 here, not 480.
            WindowHeight = GetXMLItem(ds, "Video Window", "wHeight", 600, True)
            WindowWidth = GetXMLItem(ds, "Video Window", "wWidth", 600, True)

            WindowHPos = GetXMLItem(ds, "Video Window", "wLeft", 0, True)
            WindowVPos = GetXMLItem(ds, "Video Window", "wTop", 0, True)

            AlwaysAcquire = GetXMLItem(ds, "Video Window", "AlwaysAcquire", False, True)

            AlwaysOnTop = GetXMLItem(ds, "Video Window", "AlwaysOnTop", 0S, True)

            ' CrossHair is saved as 1 or 0, and Option Strict Off converts that value into the
            ' Boolean field, with True used when the key is missing.
            ShowCenter = GetXMLItem(ds, "Video Window", "CrossHair", True, True)
            CrosshairSize = GetXMLItem(ds, "Video Window", "CrossHairSize", 250S, True)
            CrossHairSize2 = GetXMLItem(ds, "Video Window", "CrossHairSize2", 100S, True)

            TargetX = GetXMLItem(ds, "Video Window", "TargetX", 320, True)
            Targety = GetXMLItem(ds, "Video Window", "TargetY", 240, True)

            For i = 0 To 7
                ' A missing channel name falls back to the index text, so channel 3 becomes "3",
                ' not the "CH 3"-style names set by the reset.
                VChanSettings(i).ChanName = GetXMLItem(ds, "Channel", i.ToString, i.ToString, True)
                ' CShort makes the fallback a Short. Channel 3 without a stored value gets LED 2 +
                ' 3 = 5.
                VChanSettings(i).LEDNum = GetXMLItem(ds, "LedCh", i.ToString, CShort(2 + i), True)
                VChanSettings(i).MirrorX = GetXMLItem(ds, "GrabDirectionX", i.ToString, False, True)
                VChanSettings(i).MirrorY = GetXMLItem(ds, "GrabDirectionY", i.ToString, False, True)
            Next
        Catch ex As Exception
            ExceptionHandler("RestoreVideoSettings", ex, ErrModID)
        End Try
    End Sub

    Public Sub New()
        ResetVideoSettings()
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves LEDNum at 2. LEDPower is neither saved nor restored by
    ''' the methods shown here.
    ''' </summary>
    Public Class VChanSetting
        Public Property ChanName As String = ""
        Public Property LEDNum As Short = 2
        Public Property MirrorX As Boolean = False
        Public Property MirrorY As Boolean = False
        Public Property LEDPower As Single = 0

        Public Sub New()
        End Sub

        Public Sub New(ByVal cN As String, ByVal LNum As Short)
            ChanName = cN
            LEDNum = LNum
        End Sub
    End Class

    ''' <summary>
    ''' Writes one key straight to the file through the path-based SetXMLitem. Because
    ''' SaveVideoSettings loads the existing file before writing, this InitDirs entry is kept.
    ''' </summary>
    Public Sub WriteImageFileInitDir(InitDir As String)
        SetXMLitem(AppDataPath & "\ISIVideo.xml", "InitDirs", "ImageFile", InitDir)
    End Sub

    ''' <summary>
    ''' Reads the same InitDirs key. An empty string is passed as the fallback when the key is
    ''' absent.
    ''' </summary>
    Public Function GetImageFileInitDir() As String
        Return GetXMLItem(AppDataPath & "\ISIVideo.xml", "InitDirs", "ImageFile", "", True)
    End Function

End Class
