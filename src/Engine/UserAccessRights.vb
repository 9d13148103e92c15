Namespace Engine

    Public Class UserAccessRights

        Public Sub New(File As String)

        End Sub

        ''' <summary>
        ''' "FileRead": True when File can be opened for reading. "FileWrite": True when a file can be
        ''' created in Folder. False otherwise.
        ''' </summary>
        Public Function DirectoryPermissionsExist(Folder As String, File As String, Right As String) As Boolean

            Try

                Select Case Right

                    Case "FileRead"

                        IO.File.OpenRead(File).Close()
                        Return True

                    Case "FileWrite"

                        Dim Probe As String = IO.Path.Combine(Folder, IO.Path.GetRandomFileName())
                        IO.File.Create(Probe).Close()
                        IO.File.Delete(Probe)
                        Return True

                End Select

            Catch ex As Exception

            End Try

            Return False

        End Function

    End Class

End Namespace
