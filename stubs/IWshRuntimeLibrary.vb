' Stand-in for IWshRuntimeLibrary (Windows Script Host Object Model, a COM library not present
' here). Only what Configura_Atalhos_Sistema calls: a shortcut is saved as a small text file at
' the given path that names its target, working folder, description and window style.
Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(PathLink As String) As IWshShortcut
            Return New IWshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Public ReadOnly Property FullName As String
        Public Property TargetPath As String = ""
        Public Property WorkingDirectory As String = ""
        Public Property Description As String = ""
        Public Property WindowStyle As Integer = 1

        Friend Sub New(caminho As String)
            FullName = caminho
        End Sub

        Public Sub Save()
            System.IO.File.WriteAllLines(FullName, {
                "[Shortcut]",
                "TargetPath=" & TargetPath,
                "WorkingDirectory=" & WorkingDirectory,
                "Description=" & Description,
                "WindowStyle=" & WindowStyle})
        End Sub
    End Class

End Namespace
