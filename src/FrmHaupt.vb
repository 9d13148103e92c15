''' <summary>
''' Loads the saved sensors into a grid of port, index and value type, and saves them when the
''' button is clicked. Load sets menu texts 80, 89 and 90 before selecting the sensor count. That
''' order matters because the selection fires SelectedIndexChanged, which resizes both grids, and
''' RowsAdded then fills each new row with those texts as defaults. The loop afterwards overwrites
''' the rows with the loaded values.
''' </summary>
Public Class FrmHaupt

    Private Sub FrmHaupt_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        IO.Directory.CreateDirectory(AppSettings.FolderAlleUserSettings)
        Language_Strings_For_Menu(80) = "nicht gesetzt"
        Language_Strings_For_Menu(89) = "Absolutwert"
        Language_Strings_For_Menu(90) = "Relativwert"
        ValueType.Items.AddRange(Language_Strings_For_Menu(89), Language_Strings_For_Menu(90))

        Dim Sensors As List(Of Sensor_) = GetSensorSettingsFromXMLFile()

        For i As Integer = 1 To AppSettings.ConnectedDevicesCounter
            CbxSensorsCounter.Items.Add(i)
        Next
        CbxSensorsCounter.SelectedItem = Sensors.Count

        For i As Integer = 0 To Sensors.Count - 1
            With Sensors(i)
                ' A stored "-1" port or index shows text 80. ValueType is used directly as an
                ' index into the menu texts, so it has to be 89 or 90.
                DGVPortsSettings.Rows(i).SetValues(IIf(.Port = "-1", Language_Strings_For_Menu(80), .Port), IIf(.Index = "-1", Language_Strings_For_Menu(80), .Index), Language_Strings_For_Menu(.ValueType))
            End With
        Next

    End Sub

    Private Sub CbxSensorsCounter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbxSensorsCounter.SelectedIndexChanged

        DGVPortsSettings.RowCount = CbxSensorsCounter.SelectedItem
        DGVMeasurementData.RowCount = CbxSensorsCounter.SelectedItem

    End Sub

    Private Sub DGVPortsSettings_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DGVPortsSettings.RowsAdded

        For i As Integer = e.RowIndex To e.RowIndex + e.RowCount - 1
            DGVPortsSettings.Rows(i).SetValues(Language_Strings_For_Menu(80), Language_Strings_For_Menu(80), Language_Strings_For_Menu(89))
        Next

    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        If SavedSensorSettings() = False Then MessageBox.Show("Die Einstellungen konnten nicht gespeichert werden!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

End Class
