' Stores and restores the sensor configuration as an XML file in the all-users settings folder,
' and wraps reading and writing of INI-style settings. SavedSensorSettings rebuilds
' AppSettings.Sensors from the main form's port grid and writes it out, using CreateNode for each
' leaf element. GetSensorSettingsFromXMLFile reads the same layout back and probes each sensor
' through SensorConnected, which sends a serial request to the device. SettingsFileRead and
' SettingsFileWrite choose between a UTF-8 file handler and the kernel32 profile functions, using
' SettingsFilePath when no file is given. All paths are built by appending to
' AppSettings.FolderAlleUserSettings, so that folder string must end with a path separator.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Xml
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Module mdlIniFile

    ''' <summary>
    ''' The Ansi declarations marshal every string argument as ANSI text, so these two calls only
    ''' serve the older non-UTF-8 INI files.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileStringA Lib "kernel32.dll" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Ansi Function WritePrivateProfileStringA Lib "kernel32.dll" (ByVal lpSection As String, ByVal lpSetting As String, ByVal lpValue As String, ByVal lpFileName As String) As Integer

    Public Function SavedSensorSettings() As Boolean

        Try

            With AppSettings

                Dim XMLFile As String = AppSettings.FolderAlleUserSettings & My.Application.Info.AssemblyName & ".xml"
                Dim UserAccess As New Engine.UserAccessRights(XMLFile)

                ' Writing only happens when this check for the "FileWrite" right succeeds;
                ' otherwise nothing is written and the function returns False.
                Dim DirectoryPermissions As Boolean = UserAccess.DirectoryPermissionsExist(AppSettings.FolderAlleUserSettings, XMLFile, "FileWrite")

                If DirectoryPermissions = True Then

                    Using Writer As New XmlTextWriter(XMLFile, System.Text.Encoding.UTF8)
                    With Writer

                        .Formatting = Formatting.Indented
                        .Indentation = 4

                        ' Passing True writes standalone="yes" into the XML declaration.
                        .WriteStartDocument(True)
                        .WriteStartElement("ApplicationSettings")
                        .WriteStartElement("Setting")

                        CreateNode("ConnectedDevicesCounter", AppSettings.ConnectedDevicesCounter, Writer)
                        ' The reader uses Counter to decide how many SensorN elements to load, so
                        ' it comes from the combo box text and not from the grid row count; for
                        ' example a Counter of "3" makes the reader fetch Sensor0, Sensor1 and
                        ' Sensor2.
                        CreateNode("Counter", FrmHaupt.CbxSensorsCounter.Text, Writer)

                        ' AppSettings.Sensors is replaced before any sensor is written, so the
                        ' in-memory list follows the grid even if writing fails later.
                        AppSettings.Sensors = New List(Of Sensor_)
                        Dim SensorData As Sensor_ = Nothing
                        Dim Value As String = String.Empty

                        For i As Integer = 0 To FrmHaupt.DGVPortsSettings.Rows.Count - 1

                            SensorData.Number = (i + 1).ToString

                            Value = FrmHaupt.DGVPortsSettings.Rows(i).Cells("Port").Value

                            Select Case Value

                                ' A cell showing the menu string at index 80 is stored as "-1" in
                                ' place of a port.
                                Case Language_Strings_For_Menu(80)

                                    SensorData.Port = "-1"

                                Case Else

                                    SensorData.Port = Value

                            End Select

                            Value = FrmHaupt.DGVPortsSettings.Rows(i).Cells("Index").Value

                            Select Case Value

                                Case Language_Strings_For_Menu(80)

                                    SensorData.Index = "-1"

                                Case Else

                                    SensorData.Index = Value

                            End Select


                            Value = FrmHaupt.DGVPortsSettings.Rows(i).Cells("ValueType").Value

                            Select Case Value

                                ' ValueType is stored as the menu string index itself, 89 or 90,
                                ' so it can be used directly as an index into
                                ' Language_Strings_For_Menu, as the tooltip line below does.
                                Case Language_Strings_For_Menu(89)

                                    SensorData.ValueType = 89

                                Case Language_Strings_For_Menu(90)

                                    SensorData.ValueType = 90

                            End Select

                            AppSettings.Sensors.Add(SensorData)
                            ' This assumes DGVMeasurementData has a row for every row of
                            ' DGVPortsSettings; a shorter grid throws here, which the outer Catch
                            ' logs before returning False.
                            FrmHaupt.DGVMeasurementData.Rows(i).Cells("Value").ToolTipText = Language_Strings_For_Menu(AppSettings.Sensors(i).ValueType)

                        Next


                        For i As Integer = 0 To AppSettings.Sensors.Count - 1

                            ' Elements are named Sensor0, Sensor1 and so on, which is the exact
                            ' form the reader builds into its XPath queries.
                            .WriteStartElement("Sensor" & i)
                            CreateNode("Number", AppSettings.Sensors(i).Number, Writer)
                            CreateNode("Port", AppSettings.Sensors(i).Port, Writer)
                            CreateNode("Index", AppSettings.Sensors(i).Index, Writer)
                            CreateNode("ValueType", AppSettings.Sensors(i).ValueType, Writer)
                            .WriteEndElement()

                        Next

                        .WriteEndElement()
                        .WriteEndDocument()
                        .Close()

                    End With
                    End Using

                    Return True

                End If

            End With

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

        Return False

    End Function

    Public Sub CreateNode(ID As String, Value As String, XMLWriter As XmlTextWriter)

        Try

            With XMLWriter

                ' Spaces are stripped because XML element names cannot contain them; for example
                ' "Sensor Port" becomes the element "SensorPort".
                .WriteStartElement(ID.Replace(" ", ""))
                .WriteString(Value)
                .WriteEndElement()

            End With

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

    End Sub

    Public Function GetSensorSettingsFromXMLFile() As List(Of Sensor_)

        Try

            With AppSettings

                Dim XMLFile As String = AppSettings.FolderAlleUserSettings & My.Application.Info.AssemblyName & ".xml"

                ' A missing file, or a failed "FileRead" check, falls through to the empty list at
                ' the end.
                If IO.File.Exists(XMLFile) Then

                    Dim UserAccess As New Engine.UserAccessRights(XMLFile)

                    Dim DirectoryPermissions As Boolean = UserAccess.DirectoryPermissionsExist(AppSettings.FolderAlleUserSettings, XMLFile, "FileRead")

                    If DirectoryPermissions = True Then

                        AppSettings.Sensors = New List(Of Sensor_) 'anlegen

                        If IO.File.Exists(XMLFile) = True Then

                            Dim SensorData As Sensor_ = Nothing
                            Dim xmlDokument As New XmlDocument
                            Dim XMLValue As String

                            Try

                                ' A failed load only shows a message; the empty document then
                                ' makes the Counter query below throw, so the outer Catch logs it
                                ' and an empty list is returned.
                                xmlDokument.Load(XMLFile)

                            Catch ex As Exception

                                MessageBox.Show("Fehler beim Laden des Dokumentes!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            End Try

                            Try

                                ' A missing node makes SelectSingleNode return Nothing and
                                ' InnerText throw, which is how an older file without this setting
                                ' falls back to 10.
                                AppSettings.ConnectedDevicesCounter = xmlDokument.SelectSingleNode("/ApplicationSettings/Setting/ConnectedDevicesCounter").InnerText

                            Catch ex As Exception

                                'Jetzt neu!
                                AppSettings.ConnectedDevicesCounter = 10

                            End Try

                            XMLValue = xmlDokument.SelectSingleNode("/ApplicationSettings/Setting/Counter").InnerText

                            Select Case XMLValue

                                Case String.Empty

                                    ' An empty Counter becomes "0", so CDbl gives 0 and the loop
                                    ' bound is -1, meaning no sensor is read.
                                    XMLValue = 0

                            End Select

                            For i As Integer = 0 To CDbl(XMLValue) - 1

                                ' SensorData is cleared at the start of each pass so no value from
                                ' the previous sensor carries over.
                                SensorData = Nothing
                                SensorData.Number = i + 1
                                SensorData.Port = xmlDokument.SelectSingleNode("/ApplicationSettings/Setting/Sensor" & i & "/Port").InnerText
                                SensorData.Index = xmlDokument.SelectSingleNode("/ApplicationSettings/Setting/Sensor" & i & "/Index").InnerText

                                Try
                                    'keine Prüfung weiterer vorhanden, das kommt vor, wenn die LRN File alt sind!

                                    SensorData.ValueType = xmlDokument.SelectSingleNode("/ApplicationSettings/Setting/Sensor" & i & "/ValueType").InnerText

                                Catch ex As Exception

                                    ' Files without a ValueType element get 90 as their value
                                    ' type.
                                    SensorData.ValueType = 90

                                End Try

                                ' Each loaded sensor is queried over its serial port, so loading
                                ' can wait up to the one-second read timeout per sensor.
                                SensorData.Connected = SensorConnected(SensorData)
                                AppSettings.Sensors.Add(SensorData)

                            Next


                        End If

                        Return AppSettings.Sensors

                    End If

                End If

            End With

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

        Return New List(Of Sensor_) 'leer

    End Function

    ''' <summary>
    ''' Returns True only when the device answers with something other than the no-values string and
    ''' without "ERR" in it; any exception also counts as not connected.
    ''' </summary>
    Private Function SensorConnected(SensorData As Sensor_) As Boolean

        Try

            Dim RecivedValue As String = String.Empty

            Dim ComPort As New Engine.COMPort()

            Dim CommunicationData As New Engine.COMPort.CommunicationData_

            With CommunicationData
                .FolderAlleUserSettings = AppSettings.FolderAlleUserSettings
                .Port = SensorData.Port
                .BoundRate = My.Settings.BaudRate
                .Parity = My.Settings.Parity
                .DataBits = My.Settings.DataBits
                .StopBits = My.Settings.StopBits
                .Handshake = My.Settings.Handshake
                .FunctionString = CreateFunctionString("Get measurement value", SensorData.Index)
                .ReadTimeout = 1000
                ' Reads give up after 1000 ms, while writes use SerialPort.InfiniteTimeout and
                ' never time out.
                .WriteTimeout = IO.Ports.SerialPort.InfiniteTimeout
                .StringIfNoValuesRecived = AppSettings.StringIfNoValuesRecived
            End With

            RecivedValue = ComPort.RequestForValuesFromDevice(CommunicationData)

            ' Carriage returns are removed first so the comparison with StringIfNoValuesRecived is
            ' not spoiled by a trailing vbCr.
            RecivedValue = RecivedValue.Replace(vbCr, String.Empty)

            Select Case RecivedValue

                Case AppSettings.StringIfNoValuesRecived

                    Return False

                Case Else

                    'kann auch ein Schritt überspringen, also nur ERR.1 zurück kommen, das darf man nicht als
                    'Fehler werten!
                    'Hier nur prüfen, ob ein Gerät angeschlossen ist und antwortet!

                    Dim ContainsERR As Boolean = RecivedValue.Contains("ERR")

                    Select Case ContainsERR

                        Case True

                            Return False

                        Case Else

                            Return True

                    End Select

            End Select

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Because IniFile is ByRef, a caller passing an empty variable gets the default path written
    ''' back into it.
    ''' </summary>
    Public Function SettingsFileRead(ByRef Section As String, ByRef Key As String, Optional ByRef Default_Renamed As String = "", Optional ByRef IniFile As String = "") As String

        'Last Update: 31.01.22

        Try

            Dim Files As New Engine.Files

            If IniFile = "" Then IniFile = SettingsFilePath()

            Dim WhatKind As Object = Files.IsUTF8File(AppSettings.FolderAlleUserSettings, IniFile)

            ' If IsUTF8File returns neither True nor False, no case matches and the function
            ' returns Nothing.
            Select Case WhatKind

                Case True  '2.1 Neue Datei einlesen im UTF-8-File

                    Return Files.Read_INI_Setting_UTF8File(AppSettings.FolderAlleUserSettings, IniFile, Section, Key, Default_Renamed)

                Case False  '2 Alte Datei einlesen VB.NET(!)

                    Dim sValue As New StringBuilder(256)
                    Dim n As Integer = 0

                    ' The API returns the number of characters copied, excluding the terminating
                    ' null, and at most 255 fit the 256-character buffer; Left trims the text to
                    ' that count.
                    n = GetPrivateProfileStringA(Section, Key, Default_Renamed, sValue, sValue.Capacity, IniFile)

                    Return Left(sValue.ToString(), n)

            End Select

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' WriteOldIniFile picks the target format: False uses the formatted-file writer and True uses
    ''' the kernel32 profile API. Failures of either path are only logged and never reach the
    ''' caller.
    ''' </summary>
    Public Sub SettingsFileWrite(ByRef Section As String, ByRef Key As String, ByRef Value As String, ByVal WriteOldIniFile As Boolean, Optional ByRef IniFile As String = "")

        Try

            Dim Files As New Engine.Files

            If IniFile = "" Then IniFile = SettingsFilePath()

            Select Case WriteOldIniFile

                Case False

                    ' The 65001 passed here is the Windows code page number for UTF-8.
                    Files.Write_INI_Setting_Into_FormatedFile(AppSettings.FolderAlleUserSettings, IniFile, Section, Key, Value, 65001, False)

                Case True

                    Dim OK As Long = WritePrivateProfileStringA(Section, Key, Value, IniFile)
                    ' WritePrivateProfileStringA returns zero on failure; Err.Raise(5) turns that
                    ' into an exception, which the Catch below logs.
                    If OK = 0 Then Err.Raise(5)

            End Select

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

    End Sub

    ''' <summary>
    ''' INI calls without a file name use this INI file beside the XML file.
    ''' </summary>
    Public Function SettingsFilePath() As String

        ' The INI name comes from the assembly name, matching the XML file name with only the
        ' extension changed.
        Try

            Return AppSettings.FolderAlleUserSettings & My.Application.Info.AssemblyName & ".ini"

        Catch ex As Exception

            DebugdateiSchreibenUndSchliessen(ex.StackTrace)

        End Try

        ' The empty string is reached only after an exception while building the path has been
        ' logged.
        Return ""

    End Function

End Module
