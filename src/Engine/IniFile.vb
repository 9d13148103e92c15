Namespace Engine

    Public Class IniFile

    End Class

End Namespace
