Imports BelveTia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SensorSettingsTests

    Public Sub New()
        ' AppSettings is a shared module field, so each test replaces it and points it at a fresh
        ' temp folder. Because tests run one at a time, these replacements never overlap.
        AppSettings = New AppSettings_ With {.FolderAlleUserSettings = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar}
        Directory.CreateDirectory(AppSettings.FolderAlleUserSettings)
    End Sub

    Private Function StartForm() As FrmHaupt
        ' Assigning Nothing drops the default instance, so the next access builds a new form whose
        ' Load runs again, as after a restart.
        BelveTia.My.MyProject.Forms.FrmHaupt = Nothing
        BelveTia.My.MyProject.Forms.FrmHaupt.Show()
        Return BelveTia.My.MyProject.Forms.FrmHaupt
    End Function

    Private Function XmlFile() As String
        Return Path.ChangeExtension(SettingsFilePath(), "xml")
    End Function

    Private Function RowTexts(Row As Windows.Forms.DataGridViewRow) As String()
        Return Row.Cells.Cast(Of Windows.Forms.DataGridViewCell).Select(Function(Cell) CStr(Cell.Value)).ToArray()
    End Function

    <Fact>
    Public Sub SetUpTypedIntoTheGridIsSavedAndComesBackAfterARestart()
        Dim Form As FrmHaupt = StartForm()
        ' Selecting 2 gives both grids two default rows through the form's handlers.
        Form.CbxSensorsCounter.SelectedItem = 2
        Form.DGVPortsSettings.Rows(0).SetValues("/dev/ttyS9", "1", Language_Strings_For_Menu(90))
        SettingsFileWrite("Port", "Name", "COM1", False)
        ' With the measurement grid one row short of the ports grid, the save is expected to fail.
        ' It is expected to succeed once the row is added back.
        Form.DGVMeasurementData.Rows.RemoveAt(1)
        Assert.False(SavedSensorSettings())

        Form.DGVMeasurementData.Rows.Add()
        Assert.True(SavedSensorSettings())
        ' Saving keeps the unrelated Port setting that was written before it.
        Assert.Equal("COM1", SettingsFileRead("Port", "Name"))
        Dim Xml As New Xml.XmlDocument
        Xml.Load(XmlFile())
        ' The untouched second row is stored as -1 and 89, not as the texts shown in the grid.
        Assert.Equal("-1", Xml.SelectSingleNode("//Sensor1/Port").InnerText)
        Assert.Equal("89", Xml.SelectSingleNode("//Sensor1/ValueType").InnerText)

        Form = StartForm()
        Assert.Equal(2, Form.DGVPortsSettings.Rows.Count)
        Assert.Equal(2, Form.DGVMeasurementData.Rows.Count)
        Assert.Equal({"/dev/ttyS9", "1", Language_Strings_For_Menu(90)}, RowTexts(Form.DGVPortsSettings.Rows(0)))
        Assert.Equal({Language_Strings_For_Menu(80), Language_Strings_For_Menu(80), Language_Strings_For_Menu(89)}, RowTexts(Form.DGVPortsSettings.Rows(1)))
    End Sub

    <Fact>
    Public Sub LoaderFallsBackForMissingNodes()
        ' The file has no device-count node and no ValueType or Connected nodes. The loader is
        ' expected to give 10, 90 and False for them.
        AppSettings.ConnectedDevicesCounter = 3
        File.WriteAllText(XmlFile(), "<ApplicationSettings><Setting><Counter>1</Counter><Sensor0><Port>-1</Port><Index>2</Index></Sensor0></Setting></ApplicationSettings>")

        Dim Sensors As List(Of Sensor_) = GetSensorSettingsFromXMLFile()

        Assert.Equal(10, AppSettings.ConnectedDevicesCounter)
        Assert.Equal("2", Sensors.Single().Index)
        Assert.Equal(90, Sensors.Single().ValueType)
        Assert.False(Sensors.Single().Connected)
    End Sub

    <Fact>
    Public Sub EmptyCounterOrMissingFileLoadsNoSensor()
        Assert.Empty(GetSensorSettingsFromXMLFile())

        ' An empty Counter loads no sensor, even though Sensor0 is present.
        File.WriteAllText(XmlFile(), "<ApplicationSettings><Setting><Counter></Counter><Sensor0><Port>-1</Port><Index>2</Index></Sensor0></Setting></ApplicationSettings>")
        Assert.Empty(GetSensorSettingsFromXMLFile())
    End Sub

    <Fact>
    Public Sub SensorThatAnswersOverItsPortLoadsConnected()
        File.WriteAllText(XmlFile(), "<ApplicationSettings><Setting><Counter>3</Counter>" &
            "<Sensor0><Port>/tmp/BelveTia-COM1</Port><Index>1</Index></Sensor0>" &
            "<Sensor1><Port>/tmp/BelveTia-COM1</Port><Index>3</Index></Sensor1>" &
            "<Sensor2><Port>/tmp/BelveTia-none</Port><Index>1</Index></Sensor2></Setting></ApplicationSettings>")

        ' Only sensor 0 is expected to load as connected. Sensor 1 uses the same port with another
        ' index, and sensor 2 uses another port.
        Assert.Equal({True, False, False}, GetSensorSettingsFromXMLFile().Select(Function(Sensor) Sensor.Connected))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub SettingIsReplacedOrAddedInItsSectionAndReadBack(WriteOldIniFile As Boolean)
        Dim IniFile As String = AppSettings.FolderAlleUserSettings & "test.ini"
        Assert.Equal("fehlt", SettingsFileRead("Port", "Name", "fehlt", IniFile))

        SettingsFileWrite("Port", "Name", "COM1", WriteOldIniFile, IniFile)
        SettingsFileWrite("Other", "Name", "x", WriteOldIniFile, IniFile)
        SettingsFileWrite("Port", "Name", "COM3", WriteOldIniFile, IniFile)

        ' Rewriting Name under Port replaces its line in place. The Other section, added between
        ' the two writes, stays after it, and no line is duplicated.
        Assert.Equal({"[Port]", "Name=COM3", "[Other]", "Name=x"}, File.ReadAllLines(IniFile))
        Assert.Equal("COM3", SettingsFileRead("Port", "Name", "", IniFile))
        Assert.Equal("fehlt", SettingsFileRead("Port", "Baud", "fehlt", IniFile))
    End Sub

End Class
