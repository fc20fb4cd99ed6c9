''' <summary>
''' Starts the given task when the form is constructed, then closes itself on the first timer tick
''' that finds the task completed.
''' </summary>
Public Class frmProcessamento
	Dim _processo As Threading.Tasks.Task
	Public Sub New(processo As Threading.Tasks.Task)
		_processo = processo
		InitializeComponent()
		' Task.Start throws InvalidOperationException if the task was already started, so callers
		' must pass an unstarted task.
		_processo.Start()
	End Sub

	Private Sub tmrProcessamento_Tick(sender As Object, e As EventArgs) Handles tmrProcessamento.Tick
		If _processo IsNot Nothing Then
			If _processo.IsCompleted Then
				Me.Close()
			End If
		End If
	End Sub
End Class
