' Wraps one MIL application, system, digitizer, display and set of image buffers for a single
' camera. It provides live grabbing, still-image capture, and OCR, blob-line and model-finder
' analysis over a region of interest. InitLiteControls must run first; it allocates the handles
' that every other method shares through public fields. Grab or Snap freeze camera frames from
' ImgBufLive into ImgBufStill, and the analysis methods read ImgBufStill inside CurROI after
' clamping it with ValidateROI. Results go to listeners through the ImgProcResult, ImgProcAtSimple
' and MilChanged events, and some also go to shared variables such as SavedPMScore and
' LastOCRScore. Dispose frees the objects before the system and the application that own them.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Matrox.MatroxImagingLibrary

''' <summary>
''' Holds the MIL handles as public fields so that other parts of the program can use the same
''' objects. Several members reach the shared instance gMIL instead of Me, so this class is used as
''' a single shared object.
''' </summary>
Class clsmyMIL
    Implements IDisposable

    ''' <summary>
    ''' Carries image and display handles and an iteration counter into the shared focus hook. The
    ''' object is passed as a GCHandle cast to IntPtr, because the hook is Shared and has no
    ''' instance of its own.
    ''' </summary>
    Private Class DigHookUserData
        Public SourceImage As MIL_ID
        Public FocusImage As MIL_ID
        Public Display As MIL_ID
        Public Iteration As Integer
    End Class
#Region "Declarations"

    Private Const ErrModID As String = "modMIL"
    ''' <summary>
    ''' The defaults match the 0..639 and 0..479 bounds that ValidateROI hard-codes, so changing
    ''' them alone would not resize the usable ROI range.
    ''' </summary>
    Public Const DEFAULT_IMAGE_SIZE_X As Integer = 640
    Public Const DEFAULT_IMAGE_SIZE_Y As Integer = 480
    Public Const DEFAULT_IMAGE_SIZE_BAND As Integer = 1
    ''' <summary>
    ''' Candidate system names that InitLiteControls tries in order before falling back to the
    ''' default system.
    ''' </summary>
    Private Const Morphis As String = "\\.\M_SYSTEM_MORPHIS"
    Private Const Meteor_II As String = "\\.\M_SYSTEM_METEOR_II"
    Private Const ColorYellow As Integer = 1073807359
    Private Const ColorMagenta As Integer = 1090453759
    ''' <summary>
    ''' Starts at 0, so setting VideoChannel to 0 before any other channel returns early and applies
    ''' no channel settings.
    ''' </summary>
    Dim curVideoChannel As Short
    Public Grabbing As Boolean ' True if we are doing a Grab() Continuous

    'Handles to MIL controls. (public so that VideoCTRL can see them)
    Public App As MIL_ID = MIL.M_NULL      ' Application identifier.
    Public Sys As MIL_ID = MIL.M_NULL      ' System identifier.
    Public Dig As MIL_ID = MIL.M_NULL      ' Digitizer identifier.
    Public Disp As MIL_ID = MIL.M_NULL      ' Display identifier.
    Public Gra As MIL_ID = MIL.M_NULL      ' Graphics list identifier.
    Public DispIB As MIL_ID = MIL.M_NULL      ' Display image buffer.
    Public OCR As MIL_ID = MIL.M_NULL
    Public MMF As MIL_ID = MIL.M_NULL

    ''' <summary>
    ''' ImgBufLive is the continuous-grab target. ImgBufStill is the frozen copy that all analysis
    ''' and OCR methods read.
    ''' </summary>
    Public ImgBufLive As MIL_ID = MIL.M_NULL
    Public ImgBufStill As MIL_ID = MIL.M_NULL
    ''' <summary>
    ''' Reference image that GlobalBlobSetRefImage captures and GlobalFindBlobLine3 compares
    ''' against. The two calls must use an ROI of the same size.
    ''' </summary>
    Private imgRef As MIL_ID = MIL.M_NULL

    ''' <summary>
    ''' Shared region for OCR, blob and model searches. ValidateROI clamps it in place, so callers
    ''' can see its corners change.
    ''' </summary>
    Public CurROI As New ROI

    ''' <summary>
    ''' Bit set of LicenseEnum flags. For example, 5 enables the IMAGE_ANALYSIS and ID_OCR paths and
    ''' leaves the ModelFinder paths off.
    ''' </summary>
    Public VideoLicenses As LicenseEnum
    ''' <summary>
    ''' True only when InitLiteControls obtained a system. Grab does nothing while it is False.
    ''' </summary>
    Public Present As Boolean
    Public Enum FiltTypeE As Byte
        m_smooth = 1
    End Enum

    ''' <summary>
    ''' Flag values that can be combined. Methods test single bits with And, so any combination is
    ''' valid.
    ''' </summary>
    Public Enum LicenseEnum As Integer
        IMAGE_ANALYSIS = 1
        MACHINE_VISION = 2
        ID_OCR = 4
        JPEG = 8
        ModelFinder = 16
        StringReader = 1024
    End Enum

    ''' <summary>
    ''' ImgProcResult carries status text. ImgProcAtSimple asks a listener to show or hide a marker
    ''' at a pixel position in a given colour. MilChanged reports the channel and the grabbing
    ''' state.
    ''' </summary>
    Public Event ImgProcResult(ByVal Str As String)
    Public Event ImgProcAtSimple(ByVal X As Integer, ByVal y As Integer, ByVal doShowFlag As Boolean, ByVal Colkey As Integer)
    Public Event MilChanged(ByVal chNum As Short, ByVal isGrabbing As Boolean)

#End Region

    ''' <summary>
    ''' With no file name, asks the user through a save dialog. With no buffer, saves the live
    ''' buffer.
    ''' </summary>
    Public Sub SaveImage(Optional ByVal FName As String = "", Optional ByVal imBuf As MIL_ID = Nothing)
        Dim fname1 As String
        Try
            If FName = "" Then
                Dim fsave As New SaveFileDialog()
                fsave.Filter = "Image File  (*.bmp)|*.bmp| All Files (*.*)|*.*"
                fsave.InitialDirectory = System.IO.Path.GetDirectoryName(gVSettings.GetImageFileInitDir)
                fsave.ShowDialog()

                ' A cancelled dialog leaves FileName empty, so nothing is exported.
                If Len(fsave.FileName) = 0 Then Exit Sub
                fname1 = fsave.FileName

                'Record the current working directory for next time we open the file dialog.
                gVSettings.WriteImageFileInitDir(CurDir())

                fsave = Nothing
            Else
                fname1 = FName
            End If

            ' An omitted buffer arrives as Nothing and is replaced by ImgBufLive, so a caller who
            ' wants the frozen frame must pass ImgBufStill explicitly.
            If imBuf = Nothing Then imBuf = ImgBufLive

            MIL.MbufExport(fname1, 64, imBuf)

        Catch ex As Exception
            ExceptionHandler("SaveImage", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Allocates the application, system, display, digitizer, live and still buffers and the
    ''' graphics list, in that order. Any exception stops the sequence and leaves the later handles
    ''' at M_NULL.
    ''' </summary>
    Sub InitLiteControls(ByVal sysName As String)
        Try
            Dim ctrlAttrib As Long
            Dim ImageSizeX, ImageSizeY, ImageSizeBand As MIL_INT

            MIL.MappAlloc(MIL.M_DEFAULT, App)

            ImageSizeX = DEFAULT_IMAGE_SIZE_X
            ImageSizeY = DEFAULT_IMAGE_SIZE_Y
            ImageSizeBand = DEFAULT_IMAGE_SIZE_BAND

            ' Only whether sysName is empty matters here. Its text is never passed to MsysAlloc.
            If sysName = "" Then
                MIL.MsysAlloc("M_DEFAULT", MIL.M_DEFAULT, MIL.M_DEFAULT, Sys)
            Else
                ' Tries each named system in turn, falling back when MsysAlloc throws. If all
                ' three fail, the error is shown and Sys stays M_NULL, so Present ends up False.
                Try
                    MIL.MsysAlloc(Morphis, MIL.M_DEFAULT, 0, Sys)
                Catch ex As MILException
                    Try
                        MIL.MsysAlloc(Meteor_II, MIL.M_DEFAULT, 0, Sys)
                    Catch ex1 As MILException
                        Try
                            MIL.MsysAlloc("M_DEFAULT", MIL.M_DEFAULT, 0, Sys)
                        Catch ex2 As MILException
                            gUserMSGBox(ex2.ToString(), MsgBoxStyle.OkOnly, "MagnetActuator")
                        End Try
                    End Try
                End Try
            End If

            ' The display and digitizer depend on Sys, so if system allocation failed these calls
            ' throw and the handler ends initialisation.
            MIL.MdispAlloc(Sys, MIL.M_DEFAULT, "M_RS170", 16777216, Disp)
            MIL.MdigAlloc(Sys, MIL.M_DEFAULT, "M_RS170", MIL.M_DEFAULT, Dig)
            MIL.MdigControl(Dig, 5300, -1805)
            MIL.MdigControl(Dig, 4016, 1)

            ' The buffer attribute gains one more flag only when a digitizer exists, so the live
            ' buffer can be grabbed into only when there is a camera.
            ctrlAttrib = 36
            If Dig <> MIL.M_NULL Then ctrlAttrib = ctrlAttrib Or 8

            ' Both buffers are 640 x 480 with one 8-bit unsigned band. The live buffer is cleared
            ' so that a still copied before the first grab is black.
            MIL.MbufAllocColor(Sys, ImageSizeBand, ImageSizeX, ImageSizeY, 8 + MIL.M_UNSIGNED, ctrlAttrib, ImgBufLive)
            MIL.MbufClear(ImgBufLive, 0)

            MIL.MbufAlloc2d(Sys, ImageSizeX, ImageSizeY, 8 + MIL.M_UNSIGNED, 52, ImgBufStill)

            Present = Sys <> MIL.M_NULL

            ' A graphics list is created only alongside a display. The drawing calls in the blob
            ' and model methods use Gra.
            If Disp <> MIL.M_NULL Then
                MIL.MgraAlloc(Sys, Gra)
            End If
        Catch ex As Exception
            ExceptionHandler("InitMatroxControls", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a file into the already allocated still buffer, so later analysis runs on the file
    ''' instead of a camera frame.
    ''' </summary>
    Sub LoadImage(ByVal imgFileName As String)
        Try
            MIL.MbufControl(ImgBufStill, 1110, MIL.M_DEFAULT)
            MIL.MbufLoad(imgFileName, ImgBufStill)
        Catch ex As Exception
            ExceptionHandler("LoadImage", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Loads either an OCR font or a model-finder context, chosen by the last three characters of
    ''' the file name. The name is stored in the settings before loading, even if the load later
    ''' fails.
    ''' </summary>
    Sub LoadFont(ByVal FontFileName As String)
        Try
            gVSettings.LastOCRFont = FontFileName
            If VideoLicenses And LicenseEnum.ID_OCR Then
                ' An "mfo" file needs the ID_OCR licence bit. Any previous context held by gMIL is
                ' freed before the new one is restored into OCR.
                If Right(gVSettings.LastOCRFont, 3) = "mfo" Then             ' OCR Font
                    If gMIL.OCR <> MIL.M_NULL Then MIL.MocrFree(gMIL.OCR) : gMIL.OCR = MIL.M_NULL
                    MIL.MocrRestoreFont(FontFileName, 16, Sys, OCR)
                    MIL.MocrPreprocess(OCR, MIL.M_DEFAULT)
                End If
            End If

            If VideoLicenses And LicenseEnum.ModelFinder Then
                ' An "mmf" file needs the ModelFinder licence bit and replaces any model context
                ' already held.
                If Right(gVSettings.LastOCRFont, 3) = "mmf" Then ' Model Finder
                    If gMIL.MMF <> MIL.M_NULL Then MIL.MmodFree(gMIL.MMF) : gMIL.MMF = MIL.M_NULL
                    MIL.MmodRestore(gVSettings.LastOCRFont, Sys, MIL.M_DEFAULT, MMF)
                    MIL.MmodPreprocess(MMF, MIL.M_DEFAULT)
                End If
            End If
        Catch ex As Exception
            ExceptionHandler("LoadFont", ex, ErrModID)
        End Try
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose call, so later calls free nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Frees OCR and model contexts, graphics, display, digitizer (halted first), buffers, then
        ' the system and finally the application. Every object is freed before the system and
        ' application that own it.
        If Not Me.disposedValue Then
            If disposing Then
                If OCR <> MIL.M_NULL Then MIL.MocrFree(OCR) : OCR = MIL.M_NULL
                If MMF <> MIL.M_NULL Then MIL.MmodFree(MMF) : MMF = MIL.M_NULL
                If Gra <> MIL.M_NULL Then MIL.MgraFree(Gra)
                If Disp <> MIL.M_NULL Then MIL.MdispFree(Disp)
                ' The digitizer is halted before it is freed so that no grab is still writing into
                ' ImgBufLive when the buffers are freed below.
                If Dig <> MIL.M_NULL Then MIL.MdigHalt(Dig) : MIL.MdigFree(Dig)
                If OCR <> MIL.M_NULL Then MIL.MocrFree(OCR)
                If MMF <> MIL.M_NULL Then MIL.MmodFree(MMF)
                If ImgBufLive <> MIL.M_NULL Then MIL.MbufFree(ImgBufLive)
                If ImgBufStill <> MIL.M_NULL Then MIL.MbufFree(ImgBufStill)
                If imgRef <> MIL.M_NULL Then MIL.MbufFree(imgRef)
                If DispIB <> MIL.M_NULL Then MIL.MbufFree(DispIB)
                If Sys <> MIL.M_NULL Then MIL.MsysFree(Sys)
                If App <> MIL.M_NULL Then MIL.MappFree(App)
                App = MIL.M_NULL
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Frees any buffer already in img, clamps r, then allocates an 8-bit buffer of the inclusive
    ''' ROI size. For example, X = 100 and X2 = 199 give a width of 100. Because r is ByRef, the
    ''' caller's ROI can be changed by the clamping.
    ''' </summary>
    Sub AllocImg(ByRef img As MIL_ID, ByRef r As ROI, Optional ByVal attrib As Integer = 52)
        Try
            If img <> MIL.M_NULL Then MIL.MbufFree(img) : img = MIL.M_NULL
            ValidateROI(r)
            MIL.MbufAlloc2d(Sys, 1 + r.X2 - r.X, 1 + r.Y2 - r.Y, 8 + MIL.M_UNSIGNED, attrib, img)
        Catch ex As Exception
            ExceptionHandler("Allocate", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Smooths ImgBufStill in place, and only when the IMAGE_ANALYSIS licence bit is set. FiltType
    ''' values other than m_smooth do nothing.
    ''' </summary>
    Sub ApplyFilter(ByRef FiltType As FiltTypeE)
        If (VideoLicenses And LicenseEnum.IMAGE_ANALYSIS) = 0 Then Exit Sub
        Select Case FiltType
            Case FiltTypeE.m_smooth
                MIL.MimConvolve(ImgBufStill, ImgBufStill, CType(9437184, MIL_ID))
        End Select
    End Sub
    ''' <summary>
    ''' Runs the digitizer's focus search on the live buffer, with MoveLensHookFunction moving the
    ''' lens at each step. Returns the MIL error code, or -1 if an exception occurred.
    ''' </summary>
    Function FindFocus(ByVal Amplitude As Short) As Integer
        Dim MilErrCode As MIL_INT
        Try
            Dim UserData As New DigHookUserData
            Dim UserDataHandle As GCHandle
            MilErrCode = 0
            UserData.SourceImage = ImgBufLive
            UserData.FocusImage = ImgBufLive
            UserData.Iteration = 0
            UserData.Display = Disp
            ' Pins UserData for the length of MdigFocus so that the shared hook can recover it
            ' from the IntPtr.
            UserDataHandle = GCHandle.Alloc(UserData)
            ' Amplitude \ 2 is integer division, so 301 gives 150.
            MIL.MdigFocus(Dig, ImgBufLive, MIL.M_DEFAULT, New MIL_FOCUS_HOOK_FUNCTION_PTR(AddressOf MoveLensHookFunction), CType(UserDataHandle, IntPtr), 0, Amplitude \ 2, Amplitude, 1, MIL.M_DEFAULT, MilErrCode)
            ' The handle is freed once MdigFocus returns, so the hook may only use it during this
            ' call.
            UserDataHandle.Free()
            FindFocus = MilErrCode
        Catch ex As Exception
            ExceptionHandler("Findfocus", ex, ErrModID)
            FindFocus = -1
        End Try
    End Function

    ''' <summary>
    ''' Called by MIL during the focus search. It recovers DigHookUserData from the pointer and
    ''' always returns 0.
    ''' </summary>
    Private Shared Function MoveLensHookFunction(ByVal HookType As MIL_INT, ByVal Position As MIL_INT, ByVal UserDataHookPtr As IntPtr) As MIL_INT
        If Not IntPtr.Zero.Equals(UserDataHookPtr) Then
            Dim UserDataHandle As GCHandle = CType(UserDataHookPtr, GCHandle)
            Dim UserData As DigHookUserData = DirectCast(UserDataHandle.Target, DigHookUserData)
            ' Hook type 99 moves the lens to Position, using gCallback if one is set and otherwise
            ' ptrTester, and counts the step. Any other hook type stores Position in SavedPMScore.
            If HookType = 99 Then
                If Not gCallback Is Nothing Then
                    gCallback.MoveLens(CDbl(Position))
                ElseIf Not ptrTester Is Nothing Then
                    ptrTester.moveaxis(Position)
                End If
                UserData.Iteration += 1
            Else
                SavedPMScore = CDbl(Position)
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' With data True, restarts continuous grabbing into ImgBufLive after copying the current frame
    ''' to ImgBufStill. With data False, halts grabbing and freezes the frame in ImgBufStill.
    ''' </summary>
    Sub Grab(ByVal data As Boolean)
        Dim GrabbingCheck As Integer
        Try
            If Not Present Then Exit Sub

            ' The digitizer inquiry result must equal 1 for a restart. Otherwise Grabbing is
            ' cleared and nothing is started.
            MIL.MdigInquire(Dig, 5315, GrabbingCheck)
            If data Then
                If GrabbingCheck = 1 Then
                    MIL.MdigHalt(Dig)
                    MIL.MbufCopy(ImgBufLive, ImgBufStill)
                    MIL.MdigGrabContinuous(Dig, ImgBufLive)
                    Grabbing = True
                Else
                    Grabbing = False
                End If
            Else
                ' The stop path raises MilChanged with False here and again after the If, so
                ' listeners receive two notifications.
                If GrabbingCheck = 1 Then MIL.MdigHalt(Dig)
                MIL.MbufCopy(ImgBufLive, ImgBufStill)
                RaiseEvent MilChanged(curVideoChannel, False)
                Grabbing = False
            End If
            RaiseEvent MilChanged(curVideoChannel, Grabbing)
        Catch ex As Exception
            ExceptionHandler("Grab", ex, ErrModID)
        End Try
    End Sub


    ''' <summary>
    ''' Finds an edge in a roi() block (left, top, width, height) of ImgBufStill. It sums each line
    ''' into a profile, then finds where the profile crosses a threshold set at threshPercent of its
    ''' range. Returns the edge position in full-image coordinates and sets score to the contrast as
    ''' a percentage.
    ''' </summary>
    Function GEdgeDetect2(ByRef hornotVert As Boolean, ByRef roi As Integer(), Optional ByRef posScan As Boolean = True, Optional ByRef threshPercent As Single = 50, Optional ByRef score As Single = 0.0) As Integer
        Dim data(roi(2) - 1, roi(3) - 1) As Byte
        Dim child As MIL_ID = MIL.M_NULL
        Dim lineval(), maxVal, minVal, x, y, stopPt As Integer
        Dim edgeROI As New ROI
        ' edgeROI gets only the width and height. The block actually read comes from roi() as
        ' given.
        edgeROI.X2 = roi(2) : edgeROI.Y2 = roi(3)
        GEdgeDetect2 = 0


        Try
            ValidateROI(edgeROI)

            ' Copies the block into data and frees the child at once. The Finally block frees
            ' child again, but child is M_NULL by then.
            MIL.MbufChild2d(ImgBufStill, roi(0), roi(1), roi(2), roi(3), child)
            MIL.MbufGet(child, data)
            MIL.MbufFree(child) : child = MIL.M_NULL

            ' With hornotVert True, each entry of lineval is the sum along the first array index
            ' for one value of the second index. Otherwise the roles of the two indexes are
            ' swapped.
            If hornotVert Then
                ReDim lineval(UBound(data, 2))
                For y = 0 To UBound(data, 2)
                    For x = 0 To UBound(data, 1)
                        lineval(y) += data(x, y)
                    Next
                Next
                ' After the loops, the inner index has run one past its last value, so stopPt
                ' holds the number of pixels summed into each lineval entry.
                stopPt = x
            Else
                ReDim lineval(UBound(data, 1))
                For x = 0 To UBound(data, 1)
                    For y = 0 To UBound(data, 2)
                        lineval(x) += data(x, y)
                    Next
                Next
                stopPt = y
            End If

            ' Finds the indexes of the smallest and largest sums. Both start at 0 and keep the
            ' first index on ties.
            For x = 1 To UBound(lineval)
                If lineval(x) < lineval(minVal) Then minVal = x
                If lineval(x) > lineval(maxVal) Then maxVal = x
            Next

            ' For example, a minimum of 1000, a maximum of 5000 and threshPercent 50 give a
            ' threshold of 2000 + 1000 = 3000.
            Dim thresh As Integer = Math.Abs(lineval(maxVal) - lineval(minVal)) * Math.Abs(threshPercent) / 100 + lineval(minVal)

            ' A positive threshPercent looks for a rise to the threshold and a negative one for a
            ' fall. posScan picks a forward or a backward scan. If no crossing is found, x ends at
            ' UBound + 1 going forward or at -1 going back.
            If posScan Then
                For x = 1 To UBound(lineval)
                    If threshPercent > 0 And lineval(x - 1) < thresh And lineval(x) >= thresh Then Exit For
                    If threshPercent < 0 And lineval(x - 1) > thresh And lineval(x) <= thresh Then Exit For
                Next
            Else
                For x = UBound(lineval) - 1 To 0 Step -1
                    If threshPercent > 0 And lineval(x + 1) < thresh And lineval(x) >= thresh Then Exit For
                    If threshPercent < 0 And lineval(x + 1) > thresh And lineval(x) <= thresh Then Exit For
                Next
            End If

            ' The profile index is added to the roi top or left, so the result is an image row or
            ' column.
            If hornotVert Then
                GEdgeDetect2 = roi(1) + x
            Else
                GEdgeDetect2 = roi(0) + x
            End If
            ' The contrast is expressed against the largest possible range of one line sum. For
            ' example, with 100 pixels per line and max - min = 12750, score = 1275000 / 25500 =
            ' 50.
            score = (100 * (lineval(maxVal) - lineval(minVal))) / (255.0F * stopPt)

            If hornotVert Then
                ' Marks the edge at the middle of the roi across the scan direction.
                RaiseEvent ImgProcAtSimple(roi(0) + roi(2) / 2, GEdgeDetect2, True, ColorYellow)
            Else
                RaiseEvent ImgProcAtSimple(GEdgeDetect2, roi(1) + roi(3) / 2, True, ColorYellow)
            End If

        Catch ex As Exception
            ExceptionHandler("GEdgeDetect2", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
        End Try
    End Function

    ''' <summary>
    ''' Lists the characters defined in the current OCR font in ascending character-code order,
    ''' whatever order the font holds them in. Returns an empty string without the ID_OCR licence.
    ''' </summary>
    Function SortedCharList() As String
        SortedCharList = ""
        Try
            If VideoLicenses And LicenseEnum.ID_OCR Then
                Dim ExistingChars() As Char = Nothing
                GetExistingCharList(ExistingChars)
                SortedCharList = ""
                ' Tests codes 1 to 255 and skips code 2, so a character in the font outside this
                ' range, or with code 2, is left out of the list.
                For CHnum As Short = 1 To 255
                    If CHnum = 2 Then Continue For
                    If Array.Exists(Of Char)(ExistingChars, Function(c) As Boolean
                                                                Return c = Chr(CHnum)
                                                            End Function) Then
                        SortedCharList &= Chr(CHnum)
                    End If
                Next
            End If
        Catch ex As Exception
            ExceptionHandler("SortedCharList", ex, ErrModID)
        End Try
    End Function

    ''' <summary>
    ''' Adds a character to every string constraint of the OCR context so that reads can return it.
    ''' </summary>
    Public Sub AddChartoAllConstraints(ByVal CharData As Char)
        If (VideoLicenses And LicenseEnum.ID_OCR) = 0 Then Exit Sub
        Try
            Dim NumOfConstraints As Integer
            ' Loops over as many constraint indexes as this inquiry reports. Zero means no
            ' constraint is touched.
            MIL.MocrInquire(OCR, 62, NumOfConstraints)
            For consNum As Integer = 0 To NumOfConstraints - 1
                Dim currentConstraint As New System.Text.StringBuilder()
                MIL.MocrInquire(OCR, 67108864 + consNum, currentConstraint)
                MIL.MocrControl(OCR, 32768 + consNum, 285212672)
                ' A character already present is not appended, so repeated calls do not grow a
                ' constraint.
                If currentConstraint.ToString.Contains(CharData) = False Then
                    MIL.MocrSetConstraint(OCR, consNum, 285212672, currentConstraint.ToString & CharData)
                End If
            Next
        Catch ex As Exception
            ExceptionHandler("AddCharToAllConstraints", ex, ErrModID)
        End Try
    End Sub

    ' Import an OCR char into the OCR system
    ' if charlist is blank, we ask the user otherwise we import the given chars
    Sub ExportChars(Optional ByVal charlist As String = "")
        Try
            Dim charName As String
            ' Only the first character of the entered or given text is used.
            If charlist = "" Then charName = InputBox("Please Enter the Character you see") Else charName = charlist
            If charName = "" Then Exit Sub

            Dim inputCHAR As Char = charName(0)
            Dim FName As String = AppDataPath & "\tempimg.mml"
            ' Saves the whole still image to a temporary file in AppDataPath, then imports that
            ' file into the OCR context as the image of the character. A second call overwrites
            ' the same file.
            MIL.MbufSave(FName, ImgBufStill)
            MIL.MocrImportFont(FName, 1, 8, inputCHAR, OCR)

            ' Adding the new character to the constraints lets reads return it.
            AddChartoAllConstraints(inputCHAR)

        Catch ex As Exception
            ExceptionHandler("ExportChars", ex, ErrModID)
        End Try
    End Sub

    'Exports all the blank characters for all the undefined chars in given charlist
    'scans the current OCR file and finds all the existing chars in it
    Sub ExportBlankChars(ByRef charlist As String)
        ' Imports the current still image once for each character of charlist that the font lacks.
        If (VideoLicenses And LicenseEnum.ID_OCR) = 0 Then Exit Sub

        Dim ExistingChars() As Char = Nothing
        GetExistingCharList(ExistingChars)
        For CharIndex As Integer = 0 To charlist.Length - 1
            Dim TestChar As String = charlist(CharIndex)
            If Array.Exists(Of Char)(ExistingChars, Function(c) As Boolean
                                                        Return c = TestChar
                                                    End Function) = False Then
                ExportChars(TestChar)
                ' Refreshes the list after each import so that a character repeated in charlist is
                ' imported only once.
                GetExistingCharList(ExistingChars)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sizes exCharList from the reported character count, then fills it. A count of 0 gives an
    ''' empty array.
    ''' </summary>
    Private Sub GetExistingCharList(ByRef exCharList As Char())
        Try
            Dim CharNum As Integer
            MIL.MocrInquire(OCR, 206158430255, CharNum)
            ReDim exCharList(CharNum - 1)
            MIL.MocrInquire(OCR, 42, exCharList)
        Catch ex As Exception
            ExceptionHandler("GetExistingCharList", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the OCR context to a user-chosen font file and records it as the last font in the
    ''' settings. A cancelled dialog saves nothing.
    ''' </summary>
    Sub SaveOCRFont()
        Dim FontFileName As String = ""
        Try
            Dim fileobj As New SaveFileDialog()
            fileobj.Filter = "Font Files  (*.mfo)|*.mfo|All Files (*.*)|*.*"
            fileobj.InitialDirectory = gVSettings.GetImageFileInitDir
            fileobj.ShowDialog()
            If Len(fileobj.FileName) = 0 Then Exit Sub
            FontFileName = fileobj.FileName
            If FontFileName <> "" Then
                MIL.MocrSaveFont(FontFileName, 256, OCR)
                gVSettings.LastOCRFont = FontFileName
            End If
            fileobj = Nothing
        Catch ex As Exception
            ExceptionHandler("SaveOCRFont", ex, ErrModID)
        End Try
    End Sub

    'Get the OCR result for Given Font
    'GResult - the Returned string of the processed Image
    'score - The Quality factor of the returned string (0-100%)
    Sub GlobalReadString(ByRef ResultString As String, ByRef score As Double)
        ' On entry, ResultString holds the expected character count as numeric text, or is empty
        ' to use the font's setting. On exit it holds the text read. Non-numeric text makes
        ' Short.Parse throw, which the outer handler catches.
        Dim score1, MarkPos(1) As Double
        Dim child As MIL_ID = MIL.M_NULL
        Dim RString As MIL_ID = MIL.M_NULL
        Dim CurScore() As Double

        If (VideoLicenses And LicenseEnum.ID_OCR) = 0 Then Exit Sub
        Try
            MIL.MocrAllocResult(Sys, MIL.M_DEFAULT, RString)
            score1 = 0
            Dim NumChars As Short
            If ResultString <> "" Then
                NumChars = Short.Parse(ResultString)          ' convert from number string to short
                ResultString = ""
            Else
                MIL.MocrInquire(OCR, 62, NumChars)
            End If

            MIL.MocrControl(OCR, 74, 1)
            ValidateROI(CurROI)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)

            ' Pre-sizes LastOCRScore to NumChars zeros, so the score event still reports a full
            ' list when nothing is read.
            ReDim LastOCRScore(NumChars - 1)
            ' Errors while reading are swallowed so that the result events below still fire, with
            ' whatever values are set.
            Try
                MIL.MocrReadString(child, OCR, RString)
                Dim RdString As New System.Text.StringBuilder
                MIL.MocrGetResult(RString, 3, RdString)
                If RdString.ToString <> "" Then
                    Dim NumOfChars As Short
                    MIL.MocrInquire(OCR, 5634997092352, NumOfChars)
                    ReDim CurScore(NumOfChars - 1)
                    MIL.MocrGetResult(RString, 5, CurScore)
                    'If best score is higher than last score save this result and replace the last score
                    If FindMinScore(CurScore) > score1 Then ' Return most probable string
                        ' score1 starts at 0, so a result is accepted only when FindMinScore gives
                        ' a value above 0 for the per-character scores.
                        ResultString = RdString.ToString
                        score1 = FindMinScore(CurScore)  ' set score to the quality of the lowest score in the string
                        MIL.MocrGetResult(RString, 5120, score)
                        SaveOCRScores(CurScore)
                        ' The position arrays have one more slot than the character count. Only
                        ' entry 0, the first character, is used.
                        Dim CharPosX(NumOfChars) As Double
                        Dim CharPosY(NumOfChars) As Double
                        MIL.MocrGetResult(RString, 6, CharPosX)
                        MIL.MocrGetResult(RString, 7, CharPosY)
                        Dim CharWidth, charhight As Double
                        MIL.MocrInquire(OCR, 27, CharWidth)
                        MIL.MocrInquire(OCR, 28, charhight)
                        ' Converts the first character's position from ROI coordinates to image
                        ' coordinates, offset by half the character width and height. If nothing
                        ' was accepted, MarkPos stays (0, 0).
                        MarkPos(0) = CurROI.X + CharPosX(0) - CharWidth / 2
                        MarkPos(1) = CurROI.Y + CharPosY(0) + charhight / 2
                        LastOCRXPosition = CurROI.X + CharPosX(0)
                    End If
                End If
            Catch
            End Try

            Dim Spot As Point = New Point(MarkPos(0), MarkPos(1))

            RaiseEvent ImgProcResult("Char Scores: " & ScoresInString(LastOCRScore))
            RaiseEvent ImgProcResult("OCR " + ResultString + " - " + score.ToString("F0") + "%")
            RaiseEvent ImgProcAtSimple(Spot.X, Spot.Y, True, ColorYellow)
        Catch ex As Exception
            ExceptionHandler("GlobalReadString", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
            MIL.MocrFree(RString)
        End Try
    End Sub
    'Get the OCR result for Given Font
    'GResult - the Returned string of the processed Image
    'score - The Quality factor of the returned string (0-100%)
    'NumOfString - The Number of strings to read on the image
    Sub GlobalReadStrings(ByRef ResultString As String, ByRef score As Double, ByRef NumOfString As String)
        ' Same as GlobalReadString, but reads NumOfString strings, one when the text is empty.
        ' ResultString and NumOfString carry numbers in as text.
        Dim score1, MarkPos(1) As Double
        Dim child As MIL_ID = MIL.M_NULL
        Dim RString As MIL_ID = MIL.M_NULL
        Dim CurScore() As Double
        Dim NumOfStringNum As Short
        If (VideoLicenses And LicenseEnum.ID_OCR) = 0 Then Exit Sub
        Try
            MIL.MocrAllocResult(Sys, MIL.M_DEFAULT, RString)
            score1 = 0
            Dim NumChars As Short
            If ResultString <> "" Then
                NumChars = Short.Parse(ResultString)          ' convert from number string to short    
                ResultString = ""
            Else
                MIL.MocrInquire(OCR, 62, NumChars)
            End If
            If NumOfString <> "" Then
                NumOfStringNum = Short.Parse(NumOfString)          ' convert from number string to short    
            Else
                NumOfStringNum = 1
            End If
            MIL.MocrControl(OCR, 74, NumOfStringNum)
            ValidateROI(CurROI)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)

            ' Reserves NumChars x NumOfStringNum score slots. For example, 8 characters in 2
            ' strings give 16.
            ReDim LastOCRScore((NumChars * NumOfStringNum) - 1)
            Try
                MIL.MocrReadString(child, OCR, RString)
                Dim RdString As New System.Text.StringBuilder
                MIL.MocrControl(RString, 256, 1073741824)
                MIL.MocrGetResult(RString, 3, RdString)
                If RdString.Length > 0 Then
                    Dim NumOfChars As Short
                    MIL.MocrInquire(OCR, 5634997092352, NumOfChars)
                    ReDim CurScore(NumOfChars - 1)
                    MIL.MocrGetResult(RString, 5, CurScore)
                    'If best score is higher than last score save this result and replace the last score
                    score1 = FindMinScore(CurScore)
                    ' Unlike GlobalReadString, any read whose FindMinScore value is above 0 is
                    ' taken.
                    If score1 > 0 Then ' Return most probable string
                        ResultString = RdString.ToString
                        MIL.MocrGetResult(RString, 5120, score)
                        SaveOCRScores(CurScore)
                        Dim CharPosX(NumOfChars) As Double
                        Dim CharPosY(NumOfChars) As Double
                        MIL.MocrGetResult(RString, 6, CharPosX)
                        MIL.MocrGetResult(RString, 7, CharPosY)
                        Dim CharWidth, charhight As Double
                        MIL.MocrInquire(OCR, 27, CharWidth)
                        MIL.MocrInquire(OCR, 28, charhight)
                        MarkPos(0) = CurROI.X + CharPosX(0) - CharWidth / 2
                        MarkPos(1) = CurROI.Y + CharPosY(0) + charhight / 2
                        LastOCRXPosition = CurROI.X + CharPosX(0)
                    End If
                End If
            Catch ex As Exception
                ' Reading errors are reported through ExceptionHandler, unlike in
                ' GlobalReadString, and the result events below still fire.
                ExceptionHandler(ex.Message, ex, ErrModID)
            End Try

            Dim Spot As Point = New Point(MarkPos(0), MarkPos(1))
            RaiseEvent ImgProcResult("OCR Char Scores: " & ScoresInString(LastOCRScore))
            RaiseEvent ImgProcResult("OCR: " & ResultString & " - " & score.ToString("F1"))
            RaiseEvent ImgProcAtSimple(Spot.X, Spot.Y, True, ColorYellow)
        Catch ex As Exception
            ExceptionHandler("GlobalReadStrings", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
            MIL.MocrFree(RString)
        End Try
    End Sub

    ''' <summary>
    ''' Calibrates the OCR font on the CurROI area of the still image using the known string SString
    ''' and the given size ranges.
    ''' </summary>
    Sub CalibrateFont(ByVal SString As String, ByVal minx As Integer, ByVal miny As Integer, ByVal MaxX As Integer, ByVal MaxY As Integer)
        Dim child As MIL_ID = MIL.M_NULL

        Try
            ' The wait cursor is restored in Finally even when calibration throws.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ValidateROI(CurROI)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)
            MIL.MocrCalibrateFont(child, OCR, SString, minx, MaxX, 0.5, miny, MaxY, 0.5, MIL.M_DEFAULT)
        Catch ex As Exception
            ExceptionHandler("CalibrateFont", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Points LastOCRScore at the given array. The ReDim beforehand is replaced at once by the
    ''' assignment.
    ''' </summary>
    Private Sub SaveOCRScores(ByRef scores() As Double)
        ReDim LastOCRScore(scores.Length - 1)
        LastOCRScore = scores
    End Sub

    ''' <summary>
    ''' Clears the annotations from the shared instance's graphics list and display.
    ''' GlobalFindBlobLine2 calls it when no blob is found.
    ''' </summary>
    Private Sub ClearPrevBlobResults()
        Try
            ' Clear previous annotations
            MIL.MgraControl(gMIL.Gra, 12, 16777305)
            MIL.MdispControl(gMIL.Disp, 10006, MIL.M_DEFAULT)

        Catch ex As Exception
            ExceptionHandler("ClearPrevBlobResults", ex, ErrModID)
        End Try
    End Sub


    ''' <summary>
    ''' Finds a line of blobs inside CurROI. It smooths and binarizes the still image, takes the row
    ''' with the strongest projection, keeps blobs whose centre row lies within MaxDistance of that
    ''' row, and returns their mean centre in image coordinates.
    ''' </summary>
    Function GlobalFindBlobLine(ByVal MaxDistance As Double, ByRef xPos As Double, ByRef YPos As Double) As Boolean
        Dim xPosAv As Double
        Dim YPosAv As Double

        Dim child As MIL_ID = MIL.M_NULL
        Dim BlobResult As MIL_ID = MIL.M_NULL
        Dim BlobFeatureList As MIL_ID = MIL.M_NULL
        Dim Background As MIL_ID = MIL.M_NULL
        Dim ImgFiltered As MIL_ID = MIL.M_NULL
        Dim ProjResult As MIL_ID = MIL.M_NULL
        ' Without the IMAGE_ANALYSIS licence the function exits before any allocation and returns
        ' False.
        If (VideoLicenses And LicenseEnum.IMAGE_ANALYSIS) = 0 Then Exit Function
        GlobalFindBlobLine = False
        Try

            ValidateROI(CurROI)
            Dim hight As Integer = 1 + CurROI.Y2 - CurROI.Y
            ' child shares pixels with ImgBufStill, so writing into it changes the still image
            ' inside the ROI.
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, hight, child)

            'Filter Image to remove noise from original image
            AllocImg(Background, CurROI, 32788)
            ' ImgFiltered keeps a grey-level copy of the ROI for the blob calculation. Background
            ' receives the smoothed image.
            AllocImg(ImgFiltered, CurROI, 32788)
            MIL.MbufCopy(child, ImgFiltered)
            MIL.MimConvolve(child, Background, CType(9437186, MIL_ID))

            ' The binarized image is written into child, and so into ImgBufStill, and the closed
            ' result goes back into Background. Background is the mask the blobs are built from.
            MIL.MimBinarize(Background, child, 5, 128, MIL.M_NULL)
            MIL.MimClose(child, Background, 1, 4096)
            ' The projection result has one entry per ROI row. projvals has the same count, since
            ' the ROI height is 1 + Y2 - Y.
            MIL.MimAllocResult(Sys, hight, 1207975936, ProjResult)
            MIL.MimProject(Background, ProjResult, 90)
            Dim projvals(CurROI.Y2 - CurROI.Y) As Single
            MIL.MimGetResult(ProjResult, 274877906944, projvals)
            Dim GrMaxPos, curpos As Integer
            GrMaxPos = 0
            ' GrMaxPos becomes the row with the largest projection, keeping the first such row on
            ' ties.
            For curpos = 1 To UBound(projvals)
                If projvals(curpos) > projvals(GrMaxPos) Then GrMaxPos = curpos
            Next

            'Setting up the Blob Feature List to calculate 
            MIL.MblobAllocFeatureList(Sys, BlobFeatureList)      'Allocate a blob features list.

            'Select the desired features.
            MIL.MblobSelectFeature(BlobFeatureList, 259)
            MIL.MblobSelectFeature(BlobFeatureList, 257)

            MIL.MblobAllocResult(Sys, BlobResult)
            'Calculate the selected features and store it in the feature results buffer
            MIL.MblobCalculate(Background, ImgFiltered, BlobFeatureList, BlobResult)

            ' Keeps only blobs whose value for the feature later read as BlobCentY lies between
            ' GrMaxPos - MaxDistance and GrMaxPos + MaxDistance. For example, row 120 with
            ' MaxDistance 10 keeps 110 to 130.
            MIL.MblobSelect(BlobResult, 2, 35, 2, GrMaxPos - MaxDistance, GrMaxPos + MaxDistance)

            Dim NumBlobs As MIL_INT = 0
            Dim BlobCentX(), BlobCentY() As Double
            MIL.MblobGetNumber(BlobResult, NumBlobs)
            ' The blob count is stored in SavedPMScore, which other code shares.
            SavedPMScore = NumBlobs
            If NumBlobs > 0 Then
                ReDim BlobCentX(CInt(NumBlobs - 1))
                ReDim BlobCentY(UBound(BlobCentX))
                MIL.MblobGetResult(BlobResult, 34, BlobCentX)
                MIL.MblobGetResult(BlobResult, 35, BlobCentY)

                For curpos = 0 To UBound(BlobCentY)
                    YPosAv += BlobCentY(curpos)
                    xPosAv += BlobCentX(curpos)
                Next

                ' After the loop, curpos equals the blob count, so these are means. For example,
                ' centres at 100, 110 and 120 give 330 / 3 = 110.
                YPosAv /= curpos
                xPosAv /= curpos

                ' Blob centres are relative to the ROI, so the ROI origin is added.
                xPos = CurROI.X + xPosAv
                YPos = CurROI.Y + YPosAv


                Dim Spot As Point = New Point(xPos, YPos)
                RaiseEvent ImgProcResult("Blobs found: " + NumBlobs.ToString)
                ' The marker is raised with X = -1 and the line's Y.
                RaiseEvent ImgProcAtSimple(-1, Spot.Y, True, ColorMagenta)

                ' Draw the results.
                MIL.MgraColor(Gra, ColorMagenta)
                MIL.MblobDraw(Gra, BlobResult, DispIB, 1024, 134217728, MIL.M_DEFAULT)
                GlobalFindBlobLine = True
            Else
                RaiseEvent ImgProcResult("Blob Detect Failed")
                RaiseEvent ImgProcAtSimple(0, 0, False, ColorMagenta)
                GlobalFindBlobLine = False
            End If
        Catch ex As Exception
            ExceptionHandler("GlobalFindBlobLine", ex, ErrModID)
        Finally

            Call MIL.MimFree(ProjResult)
            Call MIL.MblobFree(BlobResult)
            Call MIL.MblobFree(BlobFeatureList)
            Call MIL.MbufFree(Background)
            Call MIL.MbufFree(child)
            Call MIL.MbufFree(ImgFiltered)

        End Try
    End Function
    ''' <summary>
    ''' Like GlobalFindBlobLine, but thresholds at the midpoint of the smoothed ROI's grey range.
    ''' The sign of MaxOffset sets the scan direction for the line row. rMin, when given, is used as
    ''' that row, and cMin with cMax, when both are given, limit the blob centre X range.
    ''' </summary>
    Function GlobalFindBlobLine2(ByVal MaxOffset As Double, ByRef xPos As Double, ByRef YPos As Double, Optional ByRef rMin As Integer = -1, Optional ByRef cMin As Integer = -1, Optional ByRef cMax As Integer = -1) As Boolean
        Dim xPosAv, YPosAv, MinVal, maxVal As Double
        Dim thresh As Integer
        Dim child As MIL_ID = MIL.M_NULL
        Dim BlobResult As MIL_ID = MIL.M_NULL
        Dim BlobFeatureList As MIL_ID = MIL.M_NULL
        Dim Background As MIL_ID = MIL.M_NULL
        Dim ImgFiltered As MIL_ID = MIL.M_NULL
        Dim ProjResult, histoTotal As MIL_ID

        ProjResult = MIL.M_NULL
        histoTotal = MIL.M_NULL

        If (VideoLicenses And LicenseEnum.IMAGE_ANALYSIS) = 0 Then Exit Function
        GlobalFindBlobLine2 = False
        Try
            ValidateROI(CurROI)
            Dim Hight As Integer = 1 + CurROI.Y2 - CurROI.Y
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, Hight, child)

            'Filter Image to remove noise from original image
            AllocImg(Background, CurROI, 32788)
            AllocImg(ImgFiltered, CurROI, 32788)

            'Find min and max values in image
            MIL.MbufCopy(child, ImgFiltered)

            ' The statistics are taken between grey levels 1 and 254, so the extremes 0 and 255
            ' are not counted.
            MIL.MimConvolve(child, Background, CType(9437186, MIL_ID))
            MIL.MimAllocResult(Sys, MIL.M_DEFAULT, 4096, histoTotal)
            MIL.MimStat(Background, histoTotal, 100663296, 1, 1, 254)
            MIL.MimGetResult(histoTotal, 33554432, MinVal)
            MIL.MimGetResult(histoTotal, 67108864, maxVal)
            ' Assigning the Double to an Integer rounds to the nearest even number, so a minimum
            ' of 40 and a maximum of 201 give 120.5, stored as 120.
            thresh = (MinVal + maxVal) / 2
            ' As in GlobalFindBlobLine, the binary image is written through child into
            ' ImgBufStill, and the closed mask goes into Background.
            MIL.MimBinarize(Background, child, 5, thresh, MIL.M_NULL)
            MIL.MimClose(child, Background, 1, 4096)

            'Project image on Y-Axis to find the average Y location of the Line
            MIL.MimAllocResult(Sys, Hight, 1207975936, ProjResult)
            Dim GrMaxPos, curpos As Integer
            ' With rMin = -1, the row is searched for. Any other value is used directly as the
            ' row, which is how GlobalFindBlobLine3 passes in its own result.
            If rMin = -1 Then
                MIL.MimProject(Background, ProjResult, 90)
                Dim projvals(CurROI.Y2 - CurROI.Y) As Single
                MIL.MimGetResult(ProjResult, 274877906944, projvals)

                ' A positive MaxOffset scans down from row 1 and takes the first row whose
                ' projection is above both row 0 and 512. A negative one scans up from the
                ' second-to-last row. If no row qualifies, the starting row stays.
                If MaxOffset > 0 Then
                    GrMaxPos = 0
                    For curpos = 1 To UBound(projvals)
                        If projvals(curpos) > projvals(GrMaxPos) And projvals(curpos) > 512 Then
                            GrMaxPos = curpos
                            Exit For
                        End If
                    Next
                Else
                    GrMaxPos = UBound(projvals) - 1
                    For curpos = UBound(projvals) - 2 To 1 Step -1
                        If projvals(curpos) > projvals(GrMaxPos) And projvals(curpos) > 512 Then
                            GrMaxPos = curpos
                            Exit For
                        End If
                    Next
                End If
            Else
                GrMaxPos = rMin
            End If

            'Setting up the Blob Feature List to calculate 
            MIL.MblobAllocFeatureList(Sys, BlobFeatureList)      'Allocate a blob features list.

            'Select the desired features.
            MIL.MblobSelectFeature(BlobFeatureList, 259)
            MIL.MblobSelectFeature(BlobFeatureList, 257)

            MIL.MblobAllocResult(Sys, BlobResult)
            'Calculate the selected features and store it in the feature results buffer
            MIL.MblobCalculate(Background, ImgFiltered, BlobFeatureList, BlobResult)

            ' The blob centre row must lie within |MaxOffset| of GrMaxPos, so the sign of
            ' MaxOffset affects only the direction of the search.
            MIL.MblobSelect(BlobResult, 2, 35, 2, GrMaxPos - Math.Abs(MaxOffset), GrMaxPos + Math.Abs(MaxOffset))
            ' The column filter is applied only when both cMin and cMax are 0 or greater.
            If cMax > -1 And cMin > -1 Then MIL.MblobSelect(BlobResult, 2, 34, 2, cMin, cMax)
            Dim NumBlobs As MIL_INT
            Dim BlobCentX(), BlobCentY() As Double
            MIL.MblobGetNumber(BlobResult, NumBlobs)
            If NumBlobs > 0 Then
                ReDim BlobCentX(CInt(NumBlobs - 1))
                ReDim BlobCentY(UBound(BlobCentX))
                MIL.MblobGetResult(BlobResult, 34, BlobCentX)
                MIL.MblobGetResult(BlobResult, 35, BlobCentY)


                For curpos = 0 To UBound(BlobCentY)
                    YPosAv += BlobCentY(curpos)
                    xPosAv += BlobCentX(curpos)
                Next

                YPosAv /= curpos
                xPosAv /= curpos

                xPos = CurROI.X + xPosAv
                YPos = CurROI.Y + YPosAv


                Dim Spot As Point = New Point(xPos, YPos)
                RaiseEvent ImgProcResult("Blobs found: " + NumBlobs.ToString)
                RaiseEvent ImgProcAtSimple(-1, Spot.Y, True, ColorMagenta)

                ' Draw the results.
                MIL.MgraColor(Gra, ColorMagenta)
                MIL.MblobDraw(Gra, BlobResult, DispIB, 1024, 134217728, MIL.M_DEFAULT)
                GlobalFindBlobLine2 = True
            Else
                GlobalFindBlobLine2 = False
                ' Clears earlier annotations so that an old blob drawing is not left on a failed
                ' search.
                ClearPrevBlobResults()
                RaiseEvent ImgProcResult("Blob Detect Failed")
                RaiseEvent ImgProcAtSimple(0, 0, False, ColorMagenta)
            End If
        Catch ex As Exception
            ExceptionHandler("GlobalFindBlobLine2", ex, ErrModID)
        Finally
            Call MIL.MimFree(ProjResult)
            Call MIL.MimFree(histoTotal)
            Call MIL.MblobFree(BlobResult)
            Call MIL.MblobFree(BlobFeatureList)
            Call MIL.MbufFree(Background)
            Call MIL.MbufFree(child)
            Call MIL.MbufFree(ImgFiltered)

        End Try
    End Function

    ''' <summary>
    ''' Captures the CurROI area of the still image as the reference that GlobalFindBlobLine3
    ''' combines with later frames. The ROI is clamped before the buffer is sized.
    ''' </summary>
    Sub GlobalBlobSetRefImage()
        Dim child As MIL_ID = MIL.M_NULL
        Try
            AllocImg(imgRef, CurROI, 52)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)
            ' The copy is taken from the still image, so the wanted frame must be frozen before
            ' this call.
            MIL.MbufCopy(child, imgRef)

        Catch ex As Exception
            ExceptionHandler("GlobalBlobSetRefImage", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
        End Try
    End Sub

    ''' <summary>
    ''' Combines the current ROI with imgRef to locate the line row and the leftmost and rightmost
    ''' active columns. It then hands these to GlobalFindBlobLine2, which redoes the segmentation
    ''' and returns its result. imgRef must already exist with the same ROI size.
    ''' </summary>
    Function GlobalFindBlobLine3(ByVal MaxOffset As Double, ByRef xPos As Double, ByRef YPos As Double) As Boolean
        Dim thresh As Integer
        Dim crImage As MIL_ID = MIL.M_NULL
        Dim LineImg As MIL_ID = MIL.M_NULL
        Dim Background As MIL_ID = MIL.M_NULL
        Dim ProjResult, histoTotal As MIL_ID

        ProjResult = MIL.M_NULL
        histoTotal = MIL.M_NULL

        If (VideoLicenses And LicenseEnum.IMAGE_ANALYSIS) = 0 Then Exit Function

        GlobalFindBlobLine3 = False
        Try
            ValidateROI(CurROI)
            Dim Hight As Integer = 1 + CurROI.Y2 - CurROI.Y
            Dim width As Integer = 1 + CurROI.X2 - CurROI.X
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, width, Hight, crImage)

            'Filter Image to remove noise from original image
            AllocImg(Background, CurROI, 32788)
            AllocImg(LineImg, CurROI, 32788)
            ' Both work buffers start as copies of the ROI of the still image.
            MIL.MbufCopy(crImage, Background)
            MIL.MbufCopy(crImage, LineImg)

            ' Combines the reference and the current pixels into Background. The threshold below
            ' is set from the grey range of this combined image.
            MIL.MimArith(imgRef, LineImg, Background, 17)

            MIL.MimAllocResult(Sys, MIL.M_DEFAULT, 4096, histoTotal)
            MIL.MimStat(Background, histoTotal, 100663296, 1, 1, 254)

            Dim MaxVal, MinVal As Double
            MIL.MimGetResult(histoTotal, 67108864, MaxVal)
            MIL.MimGetResult(histoTotal, 33554432, MinVal)
            ' The threshold is the midpoint of the combined image's minimum and maximum over grey
            ' levels 1 to 254.
            thresh = (MaxVal + MinVal) / 2

            MIL.MimBinarize(Background, LineImg, 5, thresh, MIL.M_NULL)

            'Project image on Y-Axis to find the average Y location of the Line
            MIL.MimAllocResult(Sys, Hight, 1207975936, ProjResult)
            MIL.MimProject(LineImg, ProjResult, 90)
            Dim projvals(CurROI.Y2 - CurROI.Y) As Single
            MIL.MimGetResult(ProjResult, 274877906944, projvals)
            Dim GrMaxPos, curpos As Integer
            ' The same first-qualifying-row rule as GlobalFindBlobLine2. Here the forward scan
            ' stops before the last row, and the backward scan starts from the last row.
            If MaxOffset > 0 Then
                GrMaxPos = 0
                For curpos = 1 To UBound(projvals) - 1
                    If projvals(curpos) > projvals(GrMaxPos) And projvals(curpos) > 512 Then
                        GrMaxPos = curpos
                        Exit For
                    End If
                Next
            Else
                GrMaxPos = UBound(projvals)
                For curpos = UBound(projvals) - 1 To 1 Step -1
                    If projvals(curpos) > projvals(GrMaxPos) And projvals(curpos) > 512 Then
                        GrMaxPos = curpos
                        Exit For
                    End If
                Next
            End If

            ' The row projection is freed and reallocated with one entry per column for the second
            ' projection.
            MIL.MimFree(ProjResult)
            Dim maxpos, minPos As Integer
            MIL.MimAllocResult(Sys, width, 1207975936, ProjResult)
            MIL.MimProject(LineImg, ProjResult, 0)
            ReDim projvals(CurROI.X2 - CurROI.X)
            MIL.MimGetResult(ProjResult, 274877906944, projvals)

            maxpos = UBound(projvals)
            minPos = 0
            ' minPos is the first column, from the left, whose projection is above column 0's.
            ' maxpos is the first column, from the right, above the last column's. If none is
            ' found, they stay 0 and the last index.
            For curpos = 1 To UBound(projvals)
                If projvals(curpos) > projvals(minPos) Then
                    minPos = curpos
                    Exit For
                End If
            Next

            For curpos = UBound(projvals) - 1 To 0 Step -1
                If projvals(curpos) > projvals(maxpos) Then
                    maxpos = curpos
                    Exit For
                End If
            Next

            ' GlobalFindBlobLine2 uses GrMaxPos as its row, minPos and maxpos as its X range, and
            ' MaxOffset as its row tolerance.
            GlobalFindBlobLine3 = GlobalFindBlobLine2(MaxOffset, xPos, YPos, GrMaxPos, minPos, maxpos)

        Catch ex As Exception
            ExceptionHandler("GlobalFindBlobLine3", ex, ErrModID)
        Finally
            Call MIL.MimFree(histoTotal)
            Call MIL.MimFree(ProjResult)
            Call MIL.MbufFree(Background)
            Call MIL.MbufFree(LineImg)
            Call MIL.MbufFree(crImage)

        End Try
    End Function

    ''' <summary>
    ''' Runs the model finder on CurROI and keeps only matches within MaxShiftPXL of TargetXPXL and
    ''' TargetYPXL. From these it picks the best-scoring match, or with SearchVector 0 to 3 the one
    ''' nearest a chosen ROI corner. It reports the position in image coordinates and sets
    ''' SavedPMScore to the rounded score.
    ''' </summary>
    Function GlobalFindShiftModel(ByRef ModelNum As Short, ByRef Xpxl As Double, ByRef yPxl As Double, Optional SearchVector As Short = -1) As Boolean
        'Search Vector is - 0 - TopRight, 1 - TopLeft, 2 - BottomRight, 3 - BottomLeft                                   
        Dim ResultCount As Integer
        Dim MinDistance As Double = 0
        Dim BestMatchNum As Integer = -1
        Dim child As MIL_ID = MIL.M_NULL
        Dim Result As MIL_ID = MIL.M_NULL
        If (VideoLicenses And LicenseEnum.ModelFinder) = 0 Then Exit Function
        Try
            ValidateROI(CurROI)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)
            MIL.MmodAllocResult(Sys, MIL.M_DEFAULT, Result)
            MIL.MmodFind(MMF, child, Result)
            ' Set to -1 so that the first match passing the shift filter is taken in corner mode,
            ' and any score beats it in score mode.
            SavedPMScore = -1
            MIL.MmodGetResult(Result, 1073741824, 206158431217, ResultCount)


            If ResultCount > 0 Then
                Dim ResultPosX(), ResultPosY(), Score() As Double
                ReDim ResultPosX(ResultCount - 1)
                ReDim ResultPosY(ResultCount - 1)
                ReDim Score(ResultCount - 1)
                MIL.MmodGetResult(Result, 1073741824, 13312, ResultPosX)
                MIL.MmodGetResult(Result, 1073741824, 17408, ResultPosY)
                MIL.MmodGetResult(Result, 1073741824, 5120, Score)

                ' If no match passes the shift filter, BestMatchNum stays 0 and match 0 is
                ' reported.
                BestMatchNum = 0
                For loopi As Integer = 0 To UBound(Score)
                    ' Both the X and Y offsets from the target must be within MaxShiftPXL. This
                    ' box test is not a radius test.
                    If Math.Abs(ResultPosX(loopi) - TargetXPXL) <= MaxShiftPXL And Math.Abs(ResultPosY(loopi) - TargetYPXL) <= MaxShiftPXL Then
                        If SearchVector < 0 Then
                            If Score(loopi) > SavedPMScore Then
                                BestMatchNum = loopi
                                SavedPMScore = Score(loopi)
                            End If
                        Else
                            ' Checking to find the best match from a given point on the search image                              
                            Dim searchROI As New ROI
                            ' For example, ROI X 100..299 and Y 50..149 become 0..199 and 0..99. A
                            ' match at (180, 90) is then 19² + 9² = 442 from corner (X2, Y2).
                            searchROI.CopyFrom(CurROI)
                            ' The match positions are relative to the ROI, so its corners are taken the same way.
                            searchROI.X2 -= searchROI.X : searchROI.Y2 -= searchROI.Y : searchROI.X = 0 : searchROI.Y = 0
                            ' Squared distances are compared, so no square root is needed. The
                            ' first accepted match sets MinDistance, because SavedPMScore is
                            ' negative until then.
                            Select Case SearchVector
                                Case 0 ' TopRight
                                    If ((searchROI.X2 - ResultPosX(loopi)) ^ 2 + (searchROI.Y2 - ResultPosY(loopi)) ^ 2 < MinDistance) Or SavedPMScore < 0 Then
                                        MinDistance = (searchROI.X2 - ResultPosX(loopi)) ^ 2 + (searchROI.Y2 - ResultPosY(loopi)) ^ 2
                                        BestMatchNum = loopi
                                    End If
                                Case 1 ' TopLeft
                                    If ((searchROI.X - ResultPosX(loopi)) ^ 2 + (searchROI.Y2 - ResultPosY(loopi)) ^ 2 < MinDistance) Or SavedPMScore < 0 Then
                                        MinDistance = (searchROI.X - ResultPosX(loopi)) ^ 2 + (searchROI.Y2 - ResultPosY(loopi)) ^ 2
                                        BestMatchNum = loopi
                                    End If
                                Case 2 ' BottomRight
                                    If ((searchROI.X2 - ResultPosX(loopi)) ^ 2 + (searchROI.Y - ResultPosY(loopi)) ^ 2 < MinDistance) Or SavedPMScore < 0 Then
                                        MinDistance = (searchROI.X2 - ResultPosX(loopi)) ^ 2 + (searchROI.Y - ResultPosY(loopi)) ^ 2
                                        BestMatchNum = loopi
                                    End If
                                Case 3 ' BottomLeft
                                    If ((searchROI.X - ResultPosX(loopi)) ^ 2 + (searchROI.Y - ResultPosY(loopi)) ^ 2 < MinDistance) Or SavedPMScore < 0 Then
                                        BestMatchNum = loopi
                                        MinDistance = (searchROI.X - ResultPosX(loopi)) ^ 2 + (searchROI.Y - ResultPosY(loopi)) ^ 2
                                    End If
                            End Select
                            ' Setting SavedPMScore to the chosen match's score makes later matches
                            ' need a strictly smaller distance.
                            SavedPMScore = Score(BestMatchNum)
                        End If
                    End If
                Next
                SavedPMScore = Math.Round(Score(BestMatchNum), 2)
                Xpxl = CurROI.X + ResultPosX(BestMatchNum)
                yPxl = CurROI.Y + ResultPosY(BestMatchNum)
                Dim Spot As Point = New Point(Xpxl, yPxl)
                RaiseEvent ImgProcResult("MF: Best Match " + SavedPMScore.ToString("F2") + "% (" + Xpxl.ToString("F1") + "," + yPxl.ToString("F1") + ")")
                RaiseEvent ImgProcResult("MF: Found " + ResultCount.ToString + " matches")
                RaiseEvent ImgProcAtSimple(Spot.X, Spot.Y, True, ColorMagenta)

                ' Draw the results.
                If DispIB <> MIL.M_NULL Then
                    MIL.MgraColor(Gra, ColorYellow)
                    ' Draws the chosen match through a child of DispIB that covers the ROI. This
                    ' happens only when a display buffer exists.
                    MIL.MmodControl(MMF, BestMatchNum, 319, Spot.X)
                    MIL.MmodControl(MMF, BestMatchNum, 320, Spot.Y)
                    Dim DyID As MIL_ID = MIL.M_NULL
                    MIL.MbufChild2d(DispIB, CurROI.X, CurROI.Y, CurROI.X2 - CurROI.X + 1, CurROI.Y2 - CurROI.Y + 1, DyID)
                    MIL.MmodDraw(Gra, Result, DyID, 65540, BestMatchNum, MIL.M_DEFAULT)
                    MIL.MbufFree(DyID)
                End If
                GlobalFindShiftModel = True
            Else
                RaiseEvent ImgProcResult("MF: NO Match")
                ' On no match, the marker is hidden by calling the video control directly, not
                ' through ImgProcAtSimple.
                gVideoCTRL.ShowCrossAtPos(0, 0, False, ColorMagenta)
                GlobalFindShiftModel = False
            End If
        Catch ex As Exception
            ExceptionHandler("GlobalFindShiftModel", ex, ErrModID)
            GlobalFindShiftModel = False
        Finally
            MIL.MbufFree(child)
            MIL.MmodFree(Result)
        End Try
    End Function
    ''' <summary>
    ''' Runs the model finder on CurROI and reports the highest-scoring match in image coordinates.
    ''' Only SearchVector &lt; 0 selects a match, so any other value returns False with the marker
    ''' hidden.
    ''' </summary>
    Function GlobalFindModel(ByRef ModelNum As Short, ByRef CrudeXPxl As Double, ByRef CrudeYPxl As Double, Optional SearchVector As Short = -1) As Boolean
        'Search Vector is - 0 - TopRight, 1 - TopLeft, 2 - BottomRight, 3 - BottomLeft                                   
        Dim ResultCount, BestMatchNum As Integer
        Dim child As MIL_ID = MIL.M_NULL
        Dim Result As MIL_ID = MIL.M_NULL
        If (VideoLicenses And LicenseEnum.ModelFinder) = 0 Then Exit Function
        GlobalFindModel = False
        Try
            ' Starting at 0 means a match must score above 0 to be chosen.
            SavedPMScore = 0
            ValidateROI(CurROI)
            MIL.MbufChild2d(ImgBufStill, CurROI.X, CurROI.Y, 1 + CurROI.X2 - CurROI.X, 1 + CurROI.Y2 - CurROI.Y, child)
            MIL.MmodAllocResult(Sys, MIL.M_DEFAULT, Result)
            MIL.MmodFind(MMF, child, Result)
            MIL.MmodGetResult(Result, 1073741824, 206158431217, ResultCount)

            If ResultCount > 0 Then
                Dim ResultPosX(), ResultPosY(), Score() As Double
                ReDim ResultPosX(ResultCount - 1)
                ReDim ResultPosY(ResultCount - 1)
                ReDim Score(ResultCount - 1)
                MIL.MmodGetResult(Result, 1073741824, 13312, ResultPosX)
                MIL.MmodGetResult(Result, 1073741824, 17408, ResultPosY)
                MIL.MmodGetResult(Result, 1073741824, 5120, Score)

                BestMatchNum = -1
                For loopi As Integer = 0 To UBound(Score)
                    If SearchVector < 0 AndAlso Score(loopi) > SavedPMScore Then
                        BestMatchNum = loopi
                        SavedPMScore = Score(loopi)
                    End If
                Next
                ' Returning inside Try still runs Finally, which frees child and Result.
                If BestMatchNum < 0 Then
                    RaiseEvent ImgProcAtSimple(0, 0, False, ColorMagenta)
                    Return False
                End If

                SavedPMScore = Math.Round(Score(BestMatchNum), 2)
                CrudeXPxl = CurROI.X + ResultPosX(BestMatchNum)
                CrudeYPxl = CurROI.Y + ResultPosY(BestMatchNum)
                Dim Spot As Point = New Point(CrudeXPxl, CrudeYPxl)
                RaiseEvent ImgProcResult("MF Best Match " + SavedPMScore.ToString("F2") + "%")
                RaiseEvent ImgProcResult("MF Found " + ResultCount.ToString + " Matches")
                RaiseEvent ImgProcAtSimple(Spot.X, Spot.Y, True, ColorMagenta)
                GlobalFindModel = True
            Else
                RaiseEvent ImgProcAtSimple(0, 0, False, ColorMagenta)
                GlobalFindModel = False
            End If
        Catch ex As Exception
            ExceptionHandler("GlobalFindShiftModel", ex, ErrModID)
        Finally
            MIL.MbufFree(child)
            MIL.MmodFree(Result)
        End Try
    End Function

    ''' <summary>
    ''' Clamps an ROI in place to the 640 x 480 image. Returns False when a degenerate axis is reset
    ''' to full size.
    ''' </summary>
    Private Function ValidateROI(ByRef r As ROI) As Boolean
        ValidateROI = True
        If r.X < 0 Then r.X = 0
        If r.Y < 0 Then r.Y = 0
        If r.X2 < 0 Then r.X2 = 0
        If r.Y2 < 0 Then r.Y2 = 0
        ' For example, X = -5 becomes 0 and X2 = 700 becomes 639.
        If r.X > 639 Then r.X = 639
        If r.Y > 479 Then r.Y = 479
        If r.X2 > 639 Then r.X2 = 639
        If r.Y2 > 479 Then r.Y2 = 479
        ' A zero or negative width, such as X = X2 = 100, resets that axis to the full 0..639
        ' range. The same applies to the height with 0..479.
        If (r.X2 - r.X) <= 0 Then r.X2 = 639 : r.X = 0 : ValidateROI = False
        If (r.Y2 - r.Y) <= 0 Then r.Y2 = 479 : r.Y = 0 : ValidateROI = False
    End Function

    ''' <summary>
    ''' Formats each score with no decimals, followed by a comma, so {95.4, 88} gives "95,88,".
    ''' </summary>
    Private Function ScoresInString(ByVal scores As Double()) As String
        Dim Str As New System.Text.StringBuilder
        For indx As Integer = 0 To scores.Length - 1
            Str.Append(scores(indx).ToString("F0") + ",")
        Next
        ScoresInString = Str.ToString
    End Function

    ''' <summary>
    ''' Takes one frame into the live buffer and copies it to the still buffer, but only when the
    ''' digitizer inquiry reports 1. Otherwise it does nothing.
    ''' </summary>
    Sub Snap()
        Dim GrabbingCheck As Integer
        Try
            MIL.MdigInquire(gMIL.Dig, 5315, GrabbingCheck)
            If GrabbingCheck = 1 Then
                MIL.MdigHalt(gMIL.Dig)
                MIL.MdigGrab(gMIL.Dig, gMIL.ImgBufLive)
                RaiseEvent MilChanged(curVideoChannel, False)
                MIL.MbufCopy(gMIL.ImgBufLive, gMIL.ImgBufStill)
            End If
        Catch ex As Exception
            ExceptionHandler("Snap", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Switching channels stops grabbing, applies the channel's mirror settings, selects the input
    ''' and checks for a camera, then restarts grabbing if it was on before.
    ''' </summary>
    Property VideoChannel As Short
        Get
            Return curVideoChannel
        End Get
        Set(value As Short)
            Dim prevState As Boolean = Grabbing
            Dim GrabbingCheck As Integer
            Try
                ' Returning early still runs Finally, but Grabbing is unchanged, so no extra grab
                ' is started.
                If curVideoChannel = value Then Exit Property
                If Grabbing Then gMIL.Grab(False)
                ' Mirror settings come from the per-channel settings, with value 1 when not
                ' mirrored and 4 when mirrored.
                If gVSettings.VChanSettings(value).MirrorX = False Then
                    MIL.MdigControl(gMIL.Dig, 4230, 1)
                Else
                    MIL.MdigControl(gMIL.Dig, 4230, 4)
                End If
                If gVSettings.VChanSettings(value).MirrorY = False Then
                    MIL.MdigControl(gMIL.Dig, 4231, 1)
                Else
                    MIL.MdigControl(gMIL.Dig, 4231, 4)
                End If
                ' The channel indexes an eight-entry table, so value must be 0 to 7. Any other
                ' value throws, is handled, and leaves curVideoChannel unchanged.
                MIL.MdigControl(gMIL.Dig, 4000, (New Integer() {1073741824, 536870912, 134217728, 16777216, 33554432, 67108864, 8388608, 4194304})(value))
                ' Pauses 20 ms between selecting the input and querying the digitizer.
                Thread.Sleep(20)
                MIL.MdigInquire(gMIL.Dig, 5315, GrabbingCheck)
                ' An inquiry result of 0 is reported as no camera on that channel, but the switch
                ' still completes.
                If GrabbingCheck = 0 Then
                    RaiseEvent ImgProcResult("No camera on channel " & gVSettings.VChanSettings(value).ChanName & "!")
                End If

                If prevState Then gMIL.Grab(True)
                curVideoChannel = value
                RaiseEvent MilChanged(curVideoChannel, Me.Grabbing)
            Catch ex As Exception
                ExceptionHandler("VideoChannel", ex, ErrModID)
            Finally
                ' Restarts grabbing if an exception left it stopped after it had been on before
                ' the switch.
                If prevState And Not Grabbing Then gMIL.Grab(True)
            End Try
        End Set
    End Property

End Class
