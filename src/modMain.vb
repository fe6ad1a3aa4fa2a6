Imports matrox
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data
Imports System.ServiceModel

''' <summary>
''' Shared state and helpers for the video driver: globals, the settings DataSet access, message
''' boxes and the remote serial number log.
''' </summary>
Module modMain
    Public Const SettingsFile = "ISIVideo"
    Private Const ErrModID As String = "modMain:"
    Public gVideoCTRL As ctrlVideo
    Public gVSettings As New clsVideoSettings
    Public gMIL As clsmyMIL
    Public AssyBit As String = "" 'blank for flex, 42 for stb
    Public LastOCRScore() As Double
    Public LastOCRXPosition As Double
    Public SavedPMScore As Double  'Finds Target, Gets Around it, Then Searches
    Public MaxShiftPXL As Single 'Used in FindShift, Searchregion Property
    Public TargetXPXL As Single 'Used in FindShift, Used for Base Indicators
    Public TargetYPXL As Single 'Used in FindShift, Used for Base Indicators
    Public ptrTester As Object = Nothing
    Public AppDataPath As String

    Public Const Manufacturer As String = "DalviDor Int'l"
    Public DocPath As String
    Public SyncContext As System.Threading.SynchronizationContext

    Private lastCallback As IDriverDuplexCallBack = Nothing
    '===================================================================
    ' Name: gCallback
    ' Written: 10/21/14 
    ' Description: This class provides access to the client's callback object.
    '   Note that this will be nothing their are no clients connected.
    '   This returns a copy of the Callback initially if no operation context
    '   is present otherwise it reurns the original for future calls. (To avoid bad
    '   pointer problems)
    '===================================================================
    Public ReadOnly Property gCallback() As IDriverDuplexCallBack
        Get
            ' Inside a WCF operation, the current caller's callback channel replaces the cached
            ' one. Outside an operation the last captured channel is returned, which is Nothing
            ' until a client has called in.
            If OperationContext.Current IsNot Nothing Then
                lastCallback = OperationContext.Current.GetCallbackChannel(Of IDriverDuplexCallBack)()
            End If
            Return lastCallback
        End Get
    End Property

    '============================================================================
    ' Name: GetAppDataPath
    ' Written: 05/11/09 
    '============================================================================
    Public Sub GetAppDataPath()
        ' Only DocPath is created here. AppDataPath is just composed.
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\"
        AppDataPath = path & Manufacturer & "\BlazerX5"

        path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\"
        DocPath = path & Manufacturer
        If Directory.Exists(DocPath) = False Then
            Directory.CreateDirectory(DocPath)
        End If
    End Sub

    '===================================================================
    ' Name: ProcessAccelerator
    ' Written: 9/5/08 
    '===================================================================
    Public Sub ProcessAccelerator(ByRef formobj As Form, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                formobj.Close()
        End Select
    End Sub

    '===================================================================
    ' Name: ExceptionHandler
    ' Written: 9/10/08 
    ' Description: This function will display the error message and the 
    '   module and procedure that the error happened in.  
    '===================================================================
    Public Sub ExceptionHandler(ByVal FuncName As String, ByVal ex As Exception, ByVal ErrSource As String)
        ' ex.Source becomes the message box title. The box blocks the calling thread until the
        ' user answers.
        gUserMSGBox("[" & ErrSource & " " & FuncName & "] " & ex.Message & vbCr & ex.StackTrace & vbCr, MsgBoxStyle.OkOnly, ex.Source)
    End Sub
    '===================================================================
    ' Name: gUserMSGBox
    ' Written: Sep 12, 2008 
    ' Description: This function was added to centralize the tools used
    '   for displaying a message to the user.  The additional functionality
    '   this function should provide is to keep track of which messages have
    '   already been displayed so that a message is not repeatedly pestering
    '   the user until the video system is improfperly using memory resources
    '   and the PC bogs down and the system is hoplessly crippled.
    '===================================================================
    Public Function gUserMSGBox(ByRef Prompt As String, Optional ByRef style As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByRef title As String = "MagnetActuator") As MsgBoxResult
        Return MsgBox(Prompt, style, title)
    End Function

    '==============================================================================
    ' Name: DetectedUserString
    ' Written: 9/10/08 
    ' Description: This function is used to test if a string has a response from
    '   user.  If this is needed the string will give the string the user clicked
    '   on, otherwise a default string is given to the user will the program is in back
    '   running.  This is used to prevent the user response from interrupting an
    '   automated test. 
    '==============================================================================
    Friend Function DetectedUserString(ByVal intvalue As Integer) As String
        ' The Integer converts to Boolean, so any nonzero value gives "OK" and 0 gives "N/A". For
        ' example, 5 gives "OK".
        Return If(intvalue, "OK", "N/A")
    End Function

    ''' <summary>
    ''' Returns 0 for an empty array; otherwise the smallest element, capped at the starting value
    ''' 200. For example, {95.5, 80.2} gives 80.2 and {250, 300} gives 200. The Short counter
    ''' overflows past 32767 elements.
    ''' </summary>
    Public Function FindMinScore(ByRef rsltPtr() As Double) As Double
        Dim i As Short 'clears the prev results
        ' Find Min Score
        Select Case rsltPtr.Length
            Case 0
                FindMinScore = 0
            Case Else
                FindMinScore = 200
        End Select

        For i = 0 To rsltPtr.Length - 1
            If FindMinScore > rsltPtr(i) Then
                FindMinScore = rsltPtr(i)
            End If
        Next
    End Function

    '===================================================================
    ' Name: ReadOCRFromDirectory
    ' Written: 11/24/08 
    ' Description: This routine will read all images in a directory and if they 
    '   are images perform OCR on them and log the serial number and attributes
    ' Used for:
    '   REQ - 5882
    '===================================================================
    Public Sub ReadOCRFromDirectory(ByRef path As String)
        Dim SN As String = ""
        Dim ModelSNScore As Double
        Dim ModelSN As String = ""
        Dim ModelFileNames() As String

        ModelFileNames = Directory.GetFiles(path, "*.bmp")
        ' An empty directory returns without touching RemoteSN.ini.
        If ModelFileNames.Length = 0 Then Exit Sub
        For k As Integer = 0 To UBound(ModelFileNames)
            ' SN holds the file name with its extension, and that is what gets logged as the
            ' generated SN.
            SN = System.IO.Path.GetFileName(ModelFileNames(k))
            ' path is expected without a trailing backslash.
            gMIL.LoadImage(path & "\" & SN)
            gMIL.GlobalReadString(ModelSN, ModelSNScore)
            ' One line is appended per image, so rerunning on the same directory logs duplicates.
            ' "F2" rounds to two places in the current culture, e.g. 87.456 gives "87.46".
            AddInstructionsForRemoteSN(SN, ModelSN, path, 0, ModelSNScore.ToString("F2"))
        Next
    End Sub

    '===================================================================
    ' Subroutine: AddInstructionsForRemoteSN
    ' Written: 8/16/08 
    '===================================================================
    Public Sub AddInstructionsForRemoteSN(ByRef GenSN As String, _
                                      ByRef BestMatch As String, _
                                      ByRef LogPath As String, _
                                      ByRef curBarLen As Short, _
                                      ByRef OCRScore As String)
        Dim File_Out As Integer = 0
        Dim Filename As String
        Try
            'write to log file
            File_Out = FreeFile()
            Filename = LogPath & "\RemoteSN.ini"
            ' Append mode creates the file if it is missing.
            FileOpen(File_Out, Filename, OpenMode.Append)
            ' WriteLine writes the fields comma separated, with strings quoted. Readers of
            ' RemoteSN.ini depend on this field order.
            WriteLine(File_Out, "NONAME.CSV", LogPath & "\" & GenSN, GenSN, BestMatch, "c:\My Documents\void.stp", 0, 0, OCRScore)
        Catch ex As Exception
            ' A failure shows a modal box, which halts an automated run until acknowledged.
            ExceptionHandler("AddInstructionsForRemoteSN", ex, ErrModID)
        Finally
            FileClose(File_Out)
        End Try
    End Sub '===end of AddInstructionsForRemoteSN


    '=============================================================================
    'Description 03/24/2015
    'Overload added to allow caller to pass in dataset
    'to avoid reading repeatedly from disk.
    ' This version of SettXML will Set an INI setting 
    '  in the xml file.
    '=============================================================================
    Public Sub SetXMLitem(Of T)(ByVal xmlFile As String, _
                          ByVal tName As String, _
                          ByVal Row As String, _
                          ByVal Value As T)
        ' The whole file is read and rewritten for one setting. To change several settings, use
        ' the DataSet overload and write once.
        Dim xdoc As New DataSet
        ' Reads the XML document into a dataSet; without one, the setting goes into a new file
        If File.Exists(xmlFile) Then xdoc.ReadXml(xmlFile, XmlReadMode.Auto)

        SetXMLitem(Of T)(xdoc, tName, Row, Value)

        ' Writes all changes into an XML document
        xdoc.WriteXml(xmlFile)
    End Sub

    Public Function GetXMLItem(Of T)(ByVal XMLFile As String, _
                           ByVal tName As String, _
                           ByVal Row As String, _
                           ByVal DefValue As T, _
                           Optional ByVal addIfDoesNotExist As Boolean = True) As T
        ' A default added for a missing item stays in this local DataSet. Nothing is written back
        ' to the file here.
        Dim xdoc As New DataSet
        ' Reads the XML document into a dataSet; without one, the defaults are returned
        If File.Exists(XMLFile) Then xdoc.ReadXml(XMLFile, XmlReadMode.Auto) '

        ' Return to the caller
        Return GetXMLItem(Of T)(xdoc, tName, Row, DefValue, addIfDoesNotExist)
    End Function

    ''' <summary>
    ''' Use The INI on the server for server settings and the client ini on the client settings
    ''' Add new items with defaults. Return the default if the table does not exist - allows running without INI
    ''' Server settings are not modified
    ''' </summary>
    Public Function GetXMLItem(Of T)(ByVal ev As DataSet, _
                        ByVal SectName As String, _
                        ByVal Row As String, _
                        ByVal DefValue As T, _
                        Optional ByVal addIfDoesNotExist As Boolean = True) As T
        Dim ChildRows() As DataRow
        Dim tblSection As DataTable
        Dim tblSetting As DataTable
        Dim SectRow() As DataRow

        tblSection = ev.Tables("Section")
        tblSetting = ev.Tables("Setting")
        If tblSection Is Nothing Then Return DefValue
        ' Find the section in the section table
        SectRow = tblSection.Select("Name='" & Replace(SectName, "'", "''") & "'")
        ' The section will only exist if someone did a set
        If SectRow.Length > 0 Then
            ' Find the row in the setting table
            ChildRows = SectRow(0).GetChildRows(ev.Relations(0))
            For i As Integer = 0 To ChildRows.Length - 1
                Try
                    ' Setting names match case-insensitively and the first match wins.
                    If ChildRows(i)("Name").ToString.ToUpper = Row.ToUpper Then
                        ' The stored value converts to T on return. A value that cannot convert,
                        ' such as DBNull or "abc" for Double, lands in the Catch. The loop then
                        ' goes on, and with addIfDoesNotExist the existing row is overwritten with
                        ' DefValue.
                        Return ChildRows(i)("Value")
                    End If
                Catch ex As Exception
                End Try
            Next
        End If


        ' Returning default if not found gives us
        ' the ability to run always
        ' This is the case where EXE works w/o INI
        ' If we have to add an item. Add it with the default value
        ' We hold true for ClientSide Changes ONLY via addIfDoesNotExist flag
        If addIfDoesNotExist = True Then
            ' This only changes the DataSet. Passing False leaves server-side settings unmodified.
            SetXMLitem(Of T)(ev, SectName, Row, DefValue)
        End If

        ' Return the default to the caller
        Return DefValue
    End Function

    ''' <summary>
    ''' Sets a setting value in the dataset, adding the section and the setting if they do not exist
    ''' </summary>
    Public Sub SetXMLitem(Of T)(ByVal ev As DataSet, _
                         ByVal SectName As String, _
                         ByVal Row As String, _
                         ByVal Value As T)


        Dim ChildRows() As DataRow
        Dim tblSection As DataTable
        Dim tblSetting As DataTable
        Dim SectRow() As DataRow


        ' A new or empty document gets the Section and Setting tables of the settings file
        If ev.Tables("Section") Is Nothing Then ev.InferXmlSchema(New StringReader("<ISIVideo><Section Name=""""><Setting Name="""" Value="""" /></Section></ISIVideo>"), Nothing)
        tblSection = ev.Tables("Section")
        tblSetting = ev.Tables("Setting")

        ' Find the section in the section table
        SectRow = tblSection.Select("Name='" & Replace(SectName, "'", "''") & "'")

        ' Add if it does not exist
        If SectRow.Length = 0 Then
            ' A missing section is created so the setting below has a parent row.
            SectRow = New DataRow() {tblSection.NewRow}
            SectRow(0)("Name") = SectName
            tblSection.Rows.Add(SectRow(0))
        End If

        ' Find the row in the setting table
        ChildRows = SectRow(0).GetChildRows(ev.Relations(0))

        For i As Integer = 0 To ChildRows.Length - 1
            ' If the row exists add the value and return
            If ChildRows(i)("Name").ToString.ToUpper = Row.ToUpper Then
                ' The name keeps its stored casing. The value is stored via ToString in the
                ' current culture, e.g. 1.5 becomes "1,5" where comma is the decimal separator.
                ChildRows(i)("Value") = Value.ToString

                ' Make sure we are not screwed out of sequence
                Exit Sub
            End If
        Next

        ' Otherwise add rows
        ChildRows = New DataRow() {tblSetting.NewRow}

        ChildRows(0)("Name") = Row
        ' Section_Id is copied after the section row was added to its table, so a new section's
        ' key is already set. This link is what lets GetChildRows find the setting next time.
        ChildRows(0)("Section_Id") = SectRow(0)("Section_Id")
        tblSetting.Rows.Add(ChildRows(0))
        ' The value is set after Add, on the row already in the table.
        ChildRows(0)("Value") = Value.ToString
    End Sub

End Module
