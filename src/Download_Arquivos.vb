Imports System.Net
Imports System.ComponentModel
Imports System.IO

Public Class Download_Arquivos

    Dim WithEvents WC As WebClient = New WebClient

    Private Sub Download_Assincrono(ByVal Ds_URL_Arquivo As String,
                                    ByVal Ds_Pasta_Baixar As String,
                                    ByVal Ds_Arquivo As String)
        Try
            ' Removes any previous copy at the target path before downloading.
            If File.Exists(Ds_Pasta_Baixar) Then File.Delete(Ds_Pasta_Baixar)

            frm_Principal.st_Status.Text = "Aguarde... Download arquivo [ " + Ds_Arquivo + " ]"

            ' Assigning the WithEvents field moves the handlers to the new client; the one it
            ' replaces is released first.
            WC.Dispose()
            WC = New WebClient()
            ' Returns immediately. Completion arrives in WC_DownloadFileCompleted.
            WC.DownloadFileAsync(New Uri(Ds_URL_Arquivo), Ds_Pasta_Baixar)

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub WC_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs) _
    Handles WC.DownloadProgressChanged

    End Sub

    Private Sub WC_DownloadFileCompleted(ByVal SENDER As Object, ByVal E As AsyncCompletedEventArgs) _
    Handles WC.DownloadFileCompleted

        ' Runs on success, failure or cancel alike. A failure is shown as Download_Assincrono
        ' shows its own.
        WC.Dispose()
        If E.Error IsNot Nothing Then MsgBox(E.Error.Message)
        frm_Principal.st_Status.Text = "Pronto."

    End Sub

End Class
