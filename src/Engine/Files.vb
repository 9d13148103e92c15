Namespace Engine

    Public Class Files

        Public Function IsUTF8File(Folder As String, File As String) As Boolean

            If Not IO.File.Exists(File) Then Return False

            Dim Preamble() As Byte = Text.Encoding.UTF8.GetPreamble()
            Dim Start(Preamble.Length - 1) As Byte

            Using Stream As IO.FileStream = IO.File.OpenRead(File)
                ' A file shorter than the mark fails the byte-count check. UTF-8 text without the
                ' byte order mark also gives False.
                Return Stream.Read(Start, 0, Start.Length) = Start.Length AndAlso Start.SequenceEqual(Preamble)
            End Using

        End Function

        Public Function Read_INI_Setting_UTF8File(Folder As String, File As String, Section As String, Key As String, Default_Renamed As String) As String

            Dim Lines As New List(Of String)(IO.File.ReadAllLines(File, Text.Encoding.UTF8))
            ' If the section is absent, SettingLine appends it only to this local list, so the
            ' file on disk is not changed by a read.
            Dim i As Integer = SettingLine(Lines, Section, Key)

            ' The value is everything after the first "=", trimmed. For example, the line "Name =
            ' a=b" read with key Name gives "a=b".
            If i < Lines.Count AndAlso IsKeyLine(Lines(i), Key) Then Return Lines(i).Substring(Lines(i).IndexOf("=") + 1).Trim

            Return Default_Renamed

        End Function

        ''' <summary>
        ''' Replaces or adds Key=Value under [Section] and writes the file in CodePage (65001: UTF-8
        ''' with its byte order mark). With ShowErrorMessage False a failure goes to the caller.
        ''' </summary>
        Public Sub Write_INI_Setting_Into_FormatedFile(Folder As String, File As String, Section As String, Key As String, Value As String, CodePage As Integer, ShowErrorMessage As Boolean)

            Try

                Dim Lines As New List(Of String)
                If IO.File.Exists(File) Then Lines.AddRange(IO.File.ReadAllLines(File, Text.Encoding.UTF8))

                Dim i As Integer = SettingLine(Lines, Section, Key)
                ' Removing and inserting at the same index replaces the line in place. When the
                ' key is absent, i points at the next section header or the end of the list, so
                ' the key becomes the section's last line. Example: with [Port], Name=COM1,
                ' [Other] and Name=COM3 written to Port, i stops at 1, the old line goes and the
                ' new one takes index 1.
                If i < Lines.Count AndAlso IsKeyLine(Lines(i), Key) Then Lines.RemoveAt(i)
                Lines.Insert(i, Key & "=" & Value)

                IO.File.WriteAllLines(File, Lines, Text.Encoding.GetEncoding(CodePage))

            Catch ex As Exception When ShowErrorMessage

                MessageBox.Show(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End Sub

        ''' <summary>
        ''' The index of Key's line under [Section], or of the line where it belongs; a missing
        ''' section is added to Lines.
        ''' </summary>
        Private Function SettingLine(Lines As List(Of String), Section As String, Key As String) As Integer

            ' Only the first matching header counts, and it is compared case-insensitively after
            ' trimming.
            Dim i As Integer = Lines.FindIndex(Function(Line) String.Compare(Line.Trim, "[" & Section & "]", True) = 0)

            If i < 0 Then
                Lines.Add("[" & Section & "]")
                i = Lines.Count - 1
            End If

            ' Scanning starts one past the header and stops at the next line starting with "[", at
            ' the key's line, or at Lines.Count. The returned i is therefore always a valid Insert
            ' position.
            Do
                i += 1
            Loop While i < Lines.Count AndAlso Not Lines(i).Trim.StartsWith("[") AndAlso Not IsKeyLine(Lines(i), Key)

            Return i

        End Function

        Private Function IsKeyLine(Line As String, Key As String) As Boolean

            Return Line.Contains("=") AndAlso String.Compare(Line.Split("="c)(0).Trim, Key, True) = 0

        End Function

    End Class

End Namespace
