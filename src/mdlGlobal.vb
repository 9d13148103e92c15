Module mdlGlobal

    Public Structure Sensor_
        Public Number As String
        Public Port As String
        Public Index As String
        Public ValueType As Integer
        Public Connected As Boolean
    End Structure

    Public Class AppSettings_
        Public FolderAlleUserSettings As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BelveTia") & IO.Path.DirectorySeparatorChar
        Public ConnectedDevicesCounter As Integer = 10
        Public Sensors As New List(Of Sensor_)
        Public StringIfNoValuesRecived As String = "Keine Werte empfangen"
    End Class

    Public AppSettings As New AppSettings_

    ''' <summary>
    ''' Menu texts by number: 80 stands for a port or index that is not set, 89 and 90 name the value types.
    ''' </summary>
    Public Language_Strings_For_Menu(90) As String

    Public Sub DebugdateiSchreibenUndSchliessen(Text As String)

        IO.File.AppendAllText(AppSettings.FolderAlleUserSettings & "Debug.txt", Now.ToString & " " & Text & Environment.NewLine)

    End Sub

    ''' <summary>
    ''' The request line that asks the device with this index for FunctionName.
    ''' </summary>
    Public Function CreateFunctionString(FunctionName As String, Index As String) As String

        Select Case FunctionName

            Case "Get measurement value"

                Return "?" & Index & vbCr

        End Select

        Return String.Empty

    End Function

End Module
