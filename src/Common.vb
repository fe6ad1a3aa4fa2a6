Imports System.ServiceModel
''' <summary>
''' Every callback is one-way. The service does not wait for the client, and client-side exceptions
''' are not returned to the service.
''' </summary>
<ServiceContract([Namespace] := "http://vendor.example")> _
Public Interface IDriverDuplexCallBack

    'Status update
    <OperationContract(IsOneWay:=True)> _
    Sub UpdateStatus(ByVal stat As String, ByVal progress As Double)

    'camera functions
    <OperationContract(IsOneWay:=True)> _
    Sub MoveLens(ByVal eqn As Double)   'Changed from moveLens 08/30/11

    'LEDs
    <OperationContract(IsOneWay:=True)> _
    Sub LEDDimmer(ByVal lednum As Byte, ByVal pwr As Single) '08/16/2011

    ''' <summary>
    ''' Lenses and LEDs are driven by the client through these callbacks.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> _
    Sub TurnLEDON(ByVal LedNum As Byte) '08/16/2011
    
    'Misc
    <OperationContract(IsOneWay:=True)> _
    Sub InitDone() '08/16/2011 this needs to be in DLL (client specified) not in Windows Service

End Interface

''' <summary>
''' A callback contract needs a duplex-capable binding. Any call on this contract lets gCallback
''' capture the caller's channel for later use.
''' </summary>
<ServiceContract(CallbackContract:=GetType(IDriverDuplexCallBack), [Namespace] := "http://vendor.example")> _
Public Interface iDriver

    '2/25/08 - Original version based on v4.01 DLL
    '7/18/08 - incorporated TIF file type code into deviceadd (version up to 4.1.18)
    '8/11/08 - incorporated code for SpeedCutter 4.Jun.. (version to be 5.0 and down the road.)
    '9/2/08 - begin incorporating odd/new features for Blazer. AutoFocus, etc. (DLL version 5.1)
    '10.29.08 - Added Method GetOCRRegion and SetOCRRegion REQ-5196

    <OperationContract()> _
    Function GetLicenses() As Short

    'Used by DLL_BAR to search for a bar within a region
    <OperationContract()>
    Function EdgeDetect2(ByRef hornotVert As Boolean, _
                         ByRef roi() As Integer, _
                         Optional ByRef posScan As Boolean = True, _
                         Optional ByRef threshPercent As Single = 50, _
                         Optional ByRef score As Single = 0) As Integer

    ''' <summary>
    ''' Returns a Byte rather than Boolean, so callers test for nonzero.
    ''' </summary>
    <OperationContract()> _
    Function GrabDirection(ByVal ch As Byte, ByVal YnotX As Boolean) As Byte '6/3/10 returns non-zero for "YES"

    '07/12/10
    'Method which tells the camera software to read the current model.
    'This was added so trackball can specify when to load a rotated model.
    ' See trkball()
    <OperationContract()> _
    Function ReadModel() As Boolean

    <OperationContract()> _
    Function MaxOCRStringSize() As Short '08/23/10

    <OperationContract()> _
    Function SetConstraint(ByVal Index As Short, ByVal value As String) As Short '11/08/2013

    <OperationContract()> _
    Function OCRStringSize() As Short '08/03/10

    <OperationContract()> _
    Function SortedCharList() As String

    ''' <summary>
    ''' score is ByRef and comes back to the caller with the result.
    ''' </summary>
    <OperationContract()> _
    Function EdgeDetect(ByRef score As Double) As Integer

    ''' <summary>
    ''' usrDescr is ByRef, so the description travels back in the reply.
    ''' </summary>
    <OperationContract()> _
    Function CheckHealth(ByRef usrDescr As String, _
                         ByVal PartLoadedState As Byte) As Short '01/22/09 Verify Shut-down Occured Properly

    <OperationContract()> _
    Function ID() As String
    'Returns SerialNumber--16 Char Max, Returns PartNumber--6 Char Max

    <OperationContract()> _
    Function Recover(ByRef usrDescr As String) As Short '01/27/09

    ''' <summary>
    ''' Amplitude is ByRef and returned alongside the position.
    ''' </summary>
    <OperationContract()> _
    Function FindFocus(ByRef Amplitude As Short) As Integer '01/20/09 returns position

    <OperationContract()> _
    Function TotalModels() As Short

    <OperationContract()> _
    Function OCRFirstCharXPos() As Single '12/12/02

    ''' <summary>
    ''' ByRef parameters are sent and returned in the message, so CrudeXPxl and CrudeYPxl come back
    ''' updated. Optional defaults are not part of the service description, so proxies generated
    ''' from metadata pass every argument.
    ''' </summary>
    <OperationContract()> _
    Function FindShift(ByRef ModelNum As Short, _
                       ByRef CrudeXPxl As Double, _
                       ByRef CrudeYPxl As Double, _
                       Optional ByRef SearchVector As Short = -1) As Boolean

    'Modification History: Used for Oped Box - 12/04/00
    <OperationContract()> _
    Function FindBlobs(ByVal MaxDistance As Double, _
                       ByRef xPos As Double, _
                       ByRef YPos As Double) As Boolean

    ''' <summary>
    ''' method is ByRef and is returned with the positions.
    ''' </summary>
    <OperationContract()> _
    Function FindBlobs2(ByRef method As Short, _
                        ByVal signedMaxOffset As Double, _
                        ByRef xPos As Double, _
                        ByRef YPos As Double) As Boolean

    <OperationContract()> _
    Function LastOPAScore() As Double

    ''' <summary>
    ''' The corners are ByRef, so they are also sent back with the reply.
    ''' </summary>
    <OperationContract()> _
    Sub SetOCRRegion(ByRef X1 As Integer, ByRef Y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer)

    <OperationContract()> _
    Sub GetOCRRegion(ByRef X1 As Integer, ByRef Y1 As Integer, ByRef X2 As Integer, ByRef Y2 As Integer)


    <OperationContract()> _
    Sub PrepareForModel(ByRef ModelChannel As Short)

    <OperationContract()> _
    Sub RestoreOriginalView()

    <OperationContract()> _
    Sub ReadString(ByRef ResultString As String, ByRef score As Double)

    ''' <summary>
    ''' NumOfStrings is a String, not a number.
    ''' </summary>
    <OperationContract()> _
    Sub ReadStrings(ByRef ResultString As String, ByRef score As Double, _
                       ByRef NumOfStrings As String)

    <OperationContract()> _
    Sub ShowAlign()

    <OperationContract()> _
    Sub ShowDiagnostics()

    <OperationContract()> _
    Sub ShowUserMenu()


    <OperationContract()> _
    Sub SaveScreen(ByRef filename As String, _
                    Optional ByRef barnum As String = "")

    <OperationContract()> _
    Sub ScreenSetFocus() '04/10/09

    <OperationContract()> _
    Sub ShowOCR(Optional ByRef VideoChan As Short = 1)

    <OperationContract()> _
    Sub ShowUserWindow(ByRef hMirror As Short, _
                        ByRef vMirror As Short, _
                        Optional ByRef Channel0Based As Short = 1)


    ''' <summary>
    ''' Being one-way, the call returns immediately. Faults are not reported back to the caller.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> _
    Sub Initialize(ByVal InstanceName As String) 'Must come first

    <OperationContract()> _
    Sub PrepareForOCR(ByVal hMirror As Short, _
                        ByVal vMirror As Short, _
                        Optional ByVal OCRChannel0Based As Short = 1)

    '=========================================================================
    ' These methods are used by the Blazer Video Button so the ocr setup
    ' can be moved to the control
    '=========================================================================
    <OperationContract()> _
    Sub SetOCRStringSize(ByVal data As Short)

    ''' <summary>
    ''' The array is ByRef, so the service can return a new array of any length.
    ''' </summary>
    <OperationContract()> _
    Sub GetPerCharScore(ByRef ScoreAr() As Double)


    <OperationContract()> _
    Sub PrepareForED(ByRef EdgeChannel As Short, Optional ByRef hMirror As Short = 1)

    <OperationContract()> _
    Sub InitializeED(ByRef MarkerFile As String)

    ''' <summary>
    ''' Corners are Short. MaxShift defaults to 640 when omitted in this interface.
    ''' </summary>
    <OperationContract()> _
    Sub FindShiftSearchRegion(ByRef X1 As Short, _
                    ByRef Y1 As Short, _
                    ByRef X2 As Short, _
                    ByRef Y2 As Short, _
                   Optional ByRef TargetX As Single = 0, _
                   Optional ByRef TargetY As Single = 0, _
                   Optional ByRef MaxShift As Single = 640)


    <OperationContract()> _
    Sub ShowTarget(ByVal HorPos As Short, ByVal vertPos As Short) '10/20/05

    <OperationContract()> _
    Sub LoadModel(ByVal data As String)

    ''' <summary>
    ''' ModelID defaults to 1 only for callers using this interface directly.
    ''' </summary>
    <OperationContract()> _
    Sub CopyImage(ByVal ImageID As Short, _
                  Optional ByVal ModelID As Short = 1)

    <OperationContract()> _
    Sub Terminate()

    <OperationContract()> _
    Sub DetectAllNew(ByRef Devs1Based() As String)

    <OperationContract()> _
    Sub SetupOpenClose(ByVal DoOpen As Boolean)

    '*****************************************************************
    'Font File Methods
    '*****************************************************************
    <OperationContract()> _
    Function GetOCRFontFile() As String
    
    <OperationContract()> _
    Sub SetOCRFont(ByVal FontFileName As String)

    <OperationContract()> _
    Sub ShowCrossHair(ByVal doShow As Boolean)

    <OperationContract()> _
    Sub SetScreen(ByVal doShow As Boolean)

    <OperationContract()> _
    Function GetScreen() As Boolean

    <OperationContract()> _
    Sub SetTopMost(ByVal doShow As Boolean)

    <OperationContract()> _
    Function GetTopMost() As Boolean

    <OperationContract()> _
    Function GetStatus() As Boolean

    <OperationContract()> _
    Function LEDNumbyVidChan(ByVal vidchannum As Byte) As Byte

    ''' <summary>
    ''' Any operation call gives gCallback an operation context. This one exists just to register
    ''' the caller's callback.
    ''' </summary>
    <OperationContract()> _
    Sub SetCallback() '10/21/14

    '10/21/14
    <OperationContract()> _
    Sub LEDNamesChanged(ByVal nm() As String)

    '10/21/14
    <OperationContract()> _
    Sub LEDPowerChanged(ByVal pwr() As Single)

End Interface
