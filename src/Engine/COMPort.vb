Namespace Engine

    Public Class COMPort

        Public Structure CommunicationData_
            Public FolderAlleUserSettings As String
            Public Port As String
            Public BoundRate As Integer
            Public Parity As IO.Ports.Parity
            Public DataBits As Integer
            Public StopBits As IO.Ports.StopBits
            Public Handshake As IO.Ports.Handshake
            Public FunctionString As String
            Public ReadTimeout As Integer
            Public WriteTimeout As Integer
            Public StringIfNoValuesRecived As String
        End Structure

        ''' <summary>
        ''' Sends FunctionString and returns the reply line with its CR; StringIfNoValuesRecived when
        ''' the port cannot be opened or nothing comes back within ReadTimeout.
        ''' </summary>
        Public Function RequestForValuesFromDevice(Data As CommunicationData_) As String

            Try

                ' The Using block closes the port on every way out, both the Return below and any
                ' exception.
                Using Port As New IO.Ports.SerialPort(Data.Port, Data.BoundRate, Data.Parity, Data.DataBits, Data.StopBits)

                    Port.Handshake = Data.Handshake
                    Port.ReadTimeout = Data.ReadTimeout
                    Port.WriteTimeout = Data.WriteTimeout
                    Port.Open()
                    Port.Write(Data.FunctionString)
                    ' ReadLine waits for the port's NewLine, which is a line feed by default, so a
                    ' reply ending in CR LF keeps its CR. If nothing arrives within ReadTimeout it
                    ' throws, and the Catch turns that into StringIfNoValuesRecived.
                    Return Port.ReadLine()

                End Using

            Catch ex As Exception

                Return Data.StringIfNoValuesRecived

            End Try

        End Function

    End Class

End Namespace
