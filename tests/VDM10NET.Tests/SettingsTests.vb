Imports System.Data
Imports System.Threading.Tasks

Public Class SettingsTests

    ' A fresh AppDataPath holding the shipped ISIVideo.xml, as the installer leaves it.
    Private Shared Function NewAppData(Optional ByVal withXml As Boolean = True) As String
        ' AppDataPath is a global, so every settings call in the test reads and writes this fresh
        ' folder.
        AppDataPath = Path.Combine(Path.GetTempPath(), "vdm-settings-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(AppDataPath)
        ' The shipped XML is copied from the test output folder, unless the test asks for a folder
        ' without it.
        If withXml Then File.Copy(Path.Combine(AppContext.BaseDirectory, "ISIVideo.xml"), Path.Combine(AppDataPath, "ISIVideo.xml"))
        Return AppDataPath
    End Function

    <Fact>
    Public Sub SaveAndRestoreKeepEveryField()
        NewAppData()
        Dim s As New clsVideoSettings
        s.LastOCRFont = "C:\fonts\serial.mfo"
        s.FastOCR = False
        s.ApplyFilter = False
        s.OverrideLED = True
        s.UserVideoChan = 5
        s.WindowHeight = 321 : s.WindowWidth = 432 : s.WindowVPos = 12 : s.WindowHPos = 34
        s.AlwaysAcquire = True
        s.AlwaysOnTop = 1
        s.ShowCenter = False
        s.CrosshairSize = 77 : s.CrossHairSize2 = 33
        s.TargetX = 100 : s.Targety = 200
        For i As Integer = 0 To 7
            s.VChanSettings(i).ChanName = "Cam" & i
            s.VChanSettings(i).LEDNum = CShort(11 - i)
            ' Even channels get MirrorX and multiples of 3 get MirrorY, so the channels differ and
            ' both flags are checked both ways.
            s.VChanSettings(i).MirrorX = (i Mod 2 = 0)
            s.VChanSettings(i).MirrorY = (i Mod 3 = 0)
        Next
        s.SaveVideoSettings()

        ' A second object reads back from disk, so only what was saved can match.
        Dim r As New clsVideoSettings
        r.RestoreVideoSettings()
        Assert.Equal(s.LastOCRFont, r.LastOCRFont)
        Assert.False(r.FastOCR)
        Assert.False(r.ApplyFilter)
        Assert.True(r.OverrideLED)
        Assert.Equal(5S, r.UserVideoChan)
        Assert.Equal({321, 432, 12, 34}, {r.WindowHeight, r.WindowWidth, r.WindowVPos, r.WindowHPos})
        Assert.True(r.AlwaysAcquire)
        Assert.Equal(1S, r.AlwaysOnTop)
        Assert.False(r.ShowCenter)
        Assert.Equal({77S, 33S}, {r.CrosshairSize, r.CrossHairSize2})
        Assert.Equal({100, 200}, {r.TargetX, r.Targety})
        For i As Integer = 0 To 7
            Assert.Equal("Cam" & i, r.VChanSettings(i).ChanName)
            Assert.Equal(CShort(11 - i), r.VChanSettings(i).LEDNum)
            Assert.Equal(i Mod 2 = 0, r.VChanSettings(i).MirrorX)
            Assert.Equal(i Mod 3 = 0, r.VChanSettings(i).MirrorY)
        Next
    End Sub

    <Fact>
    Public Sub RestoreConvertsTheOldIniFile()
        Dim dir As String = NewAppData(False)
        ' The INI uses the old keys; for example, "CrossHair=1" must come back as ShowCenter True,
        ' and Channel 3 as UserVideoChan.
        File.WriteAllLines(Path.Combine(dir, "ISIVideo.ini"), {"[General]", "Last Font=old.mfo", "ApplyFilter=True", "[Video Window]", "Channel=3", "CrossHair=1", "[Channel]", "0=Front"})
        Dim r As New clsVideoSettings
        r.RestoreVideoSettings()
        ' After conversion the INI is deleted and the XML written in its place.
        Assert.False(File.Exists(Path.Combine(dir, "ISIVideo.ini")))
        Assert.True(File.Exists(Path.Combine(dir, "ISIVideo.xml")))
        Assert.Equal("old.mfo", r.LastOCRFont)
        Assert.True(r.ApplyFilter)
        Assert.Equal(3S, r.UserVideoChan)
        Assert.True(r.ShowCenter)
        Assert.Equal("Front", r.VChanSettings(0).ChanName)
        ' Settings the file lacks come back as their defaults.
        Assert.Equal("1", r.VChanSettings(1).ChanName)
        Assert.Equal(240, r.Targety)
    End Sub

    <Fact>
    Public Sub GetXMLItemMatchesNamesCaseInsensitivelyAndAddsMissingDefaults()
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(NewAppData(), "ISIVideo.xml"), XmlReadMode.Auto)
        SetXMLitem(ds, "General", "FastOCR", True)
        ' Section and key are looked up ignoring case, so "general"/"FASTOCR" finds
        ' "General"/"FastOCR".
        Assert.True(GetXMLItem(ds, "general", "FASTOCR", False))
        ' A missing setting is added with its default, so a later read finds the first default.
        Assert.Equal(7S, GetXMLItem(ds, "New Section", "Count", 7S))
        ' The second call returns 7, not 9, because the first call stored its default.
        Assert.Equal(7S, GetXMLItem(ds, "New Section", "Count", 9S))
        ' Without addIfDoesNotExist nothing is added.
        Assert.Equal("x", GetXMLItem(ds, "New Section", "Other", "x", False))
        ' Nothing was stored, so each call returns its own default.
        Assert.Equal("y", GetXMLItem(ds, "New Section", "Other", "y", False))
    End Sub

    <Fact>
    Public Sub AFreshInstallWithoutTheFileOrWithAnEmptyOneKeepsItsSettings()
        Dim dir As String = NewAppData(False)
        Dim s As New clsVideoSettings
        s.TargetX = 123
        ' Saving runs on a task with a 10-second limit, so a save blocked on a modal box fails the
        ' test instead of hanging it.
        Assert.True(Task.Run(AddressOf s.SaveVideoSettings).Wait(10000), "the save stopped at an error box")
        Dim r As New clsVideoSettings
        r.RestoreVideoSettings()
        Assert.Equal(123, r.TargetX)

        File.Delete(Path.Combine(dir, "ISIVideo.xml"))
        ' With the XML deleted, no folder is stored and the empty string comes back.
        Assert.Equal("", s.GetImageFileInitDir())
        s.WriteImageFileInitDir("/data/images")
        Assert.Equal("/data/images", s.GetImageFileInitDir())

        ' An empty document has no tables: a read gives the default, a set adds the tables.
        Dim ds As New DataSet
        ' The empty DataSet has no tables, so the read returns the default.
        Assert.Equal(7S, GetXMLItem(ds, "General", "Count", 7S))
        SetXMLitem(ds, "General", "Count", 9S)
        ' The set created the table and row, so the next read finds 9.
        Assert.Equal(9S, GetXMLItem(ds, "General", "Count", 7S))
    End Sub

    <Fact>
    Public Sub ImageFolderIsRemembered()
        NewAppData()
        Dim s As New clsVideoSettings
        Assert.Equal("", s.GetImageFileInitDir())
        s.WriteImageFileInitDir("/data/images")
        ' SaveVideoSettings keeps the folder, because it rereads the file before writing.
        s.SaveVideoSettings()
        ' The folder written before the save is still returned after it.
        Assert.Equal("/data/images", s.GetImageFileInitDir())
    End Sub

End Class
