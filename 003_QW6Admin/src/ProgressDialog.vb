Imports Lorvilor.QualityWindow.Domain
Imports System.Threading

Public Class ProgressDialog
    Implements INotifyProgress

#Region " Member "
    Private _cancellationSource As CancellationTokenSource
#End Region

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Only a user close is intercepted, and only while a cancellation source is set. Close()
        ' called from code still closes the window, so the owner must close it once the operation
        ' has stopped.
        If e.CloseReason = CloseReason.UserClosing AndAlso _cancellationSource IsNot Nothing Then
            ' Check if cancellation is already requested to avoid redundant calls
            If Not _cancellationSource.IsCancellationRequested Then
                _cancellationSource.Cancel()
            End If
            ' This is set even when cancellation was already requested, so repeated close clicks
            ' keep the window open.
            e.Cancel = True ' Prevent closing
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub ProgressDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.WindowText = My.Application.Info.Title
        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Maximum = 100
    End Sub

    Public Sub ProgressChanged(message As String, progressPercent As Integer) Implements Lorvilor.QualityWindow.Domain.INotifyProgress.ProgressChanged
        ' ProgressChanged cannot access directly the GUI even if it is executed
        ' in the main thread of the application.
        ' In order to avoid Exceptions when calling the .ProgressText and .ProgressPercent
        ' properties, you will need to invoke and delegate the calls.
        ' This method can check when such delegation is necessary
        ' And it can invoke this same method with the proper parameters

        ' INVOKE AND DELEGATE
        If Me.InvokeRequired Then
            ' Invoke is synchronous: the calling thread waits until the UI thread has applied both
            ' values.
            Me.Invoke(New MethodInvoker(Sub() Me.ProgressChanged(message, progressPercent)))
        Else
            Me.ProgressText = message
            Me.ProgressPercent = progressPercent
            ' Repaints at once rather than waiting for queued paint messages.
            Me.Refresh()
        End If
    End Sub

    Public Property WindowText As String
        Get
            Return Me.Text
        End Get
        Set(value As String)

            ' INVOKE AND DELEGATE
            If Me.InvokeRequired Then
                Dim d As [Delegate] = (Sub() Me.Text = value)
                Me.Invoke(d)
            Else
                Me.Text = value
            End If

        End Set
    End Property

    Public Property ProgressText As String
        Get
            Return Me.Label1.Text
        End Get
        Set(value As String)

            ' INVOKE AND DELEGATE
            If Me.Label1.InvokeRequired Then
                Dim d As [Delegate] = (Sub() Me.Label1.Text = value)
                Me.Label1.Invoke(d)
            Else
                Me.Label1.Text = value
            End If

        End Set
    End Property

    Public Property ProgressPercent As Integer
        Get
            Return Me.ProgressBar1.Value
        End Get
        Set(value As Integer)

            ' INVOKE AND DELEGATE
            If Me.ProgressBar1.InvokeRequired Then
                Dim d As [Delegate] = (Sub() Me.ProgressBar1.Value = value)
                Me.ProgressBar1.Invoke(d)
            Else
                ' The value must stay within 0..100, the range set in Load, or ProgressBar throws
                ' ArgumentOutOfRangeException.
                Me.ProgressBar1.Value = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' While this is Nothing, the user can close the window freely.
    ''' </summary>
    Public Property CancellationSource As CancellationTokenSource
        Get
            Return _cancellationSource
        End Get
        Set(value As CancellationTokenSource)
            _cancellationSource = value
        End Set
    End Property
End Class
