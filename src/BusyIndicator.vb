''' <summary>
''' Shows a progress dialog on a background thread while the calling thread keeps working. The
''' constructor starts a BackgroundWorker whose DoWork hands the WorkerState to RunDialog, which
''' creates a MainForm, centers it on the owner form and pumps messages until the shared _finished
''' flag is true. Finish or Dispose sets that flag, the loop closes the form, the worker completes,
''' and its completion handler disposes the indicator. Text, progress and close calls go through
''' WorkerState to the form, so they need the dialog to be showing.
''' </summary>
Friend NotInheritable Class BusyIndicator
    Implements IDisposable

    Private _finished As Boolean
    Private _worker As System.ComponentModel.BackgroundWorker
    Private _state As WorkerState
    Private _ownerForm As Form
    Private _kind As Byte
    Private _steps As Integer
    Private _disposed As Boolean

    Friend Sub New(ByVal ownerForm As Form, ByVal kind As Byte, ByVal steps As Integer)
        _finished = False
        _disposed = False
        _state = New WorkerState()
        _worker = New System.ComponentModel.BackgroundWorker()
        _ownerForm = ownerForm
        _kind = kind
        _steps = steps
        AddHandler _worker.DoWork, AddressOf Worker_DoWork
        AddHandler _worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
        ' The worker starts at once, so the dialog may still be opening when the constructor
        ' returns.
        _worker.RunWorkerAsync(_state)
    End Sub

    Friend Sub SetBusyText(ByVal text As String)
        ' WorkerState has no form before RunDialog creates it or after it closes, so this call
        ' needs the dialog to be showing.
        Me._state.SetText(text)
    End Sub

    Friend Sub SetBusyProgress(ByVal value As Integer)
        Me._state.SetProgress(value)
    End Sub

    Friend Sub CloseProgress()
        Me._state.Close()
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        e.Result = CType(e.Argument, WorkerState).RunDialog(Me, _ownerForm, _kind, _steps)
    End Sub

    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Runs once RunDialog returns, so after Finish the indicator releases itself without the
        ' caller calling Dispose.
        Me.Dispose()
    End Sub

    Friend Sub Finish()
        _finished = True
    End Sub

    Protected Sub DisposeResources(ByVal disposing As Boolean)
        If Not _disposed AndAlso _worker IsNot Nothing Then
            _ownerForm = Nothing
            ' Setting the flag ends the message loop in RunDialog, and the empty loop below then
            ' waits until the worker thread has left DoWork before the handlers and state are
            ' released.
            _finished = True
            Do
            Loop While _worker.IsBusy
            RemoveHandler _worker.DoWork, AddressOf Worker_DoWork
            RemoveHandler _worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
            _state.Dispose()
            _state = Nothing
        End If
        _disposed = True
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Me.DisposeResources(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private NotInheritable Class WorkerState
        Implements IDisposable

        Private _owner As BusyIndicator
        Private _form As MainForm
        Private _disposed As Boolean

        Public Sub New()
            _disposed = False
        End Sub

        Friend Sub SetText(ByVal text As String)
            Me._form.SetMessage(text)
        End Sub

        Friend Sub SetProgress(ByVal value As Integer)
            Me._form.SetProgress(value)
        End Sub

        Friend Sub Close()
            Me._form.CloseProgress()
        End Sub

        Friend Function RunDialog(ByVal owner As BusyIndicator, ByVal parentForm As Form, ByVal kind As Byte, ByVal steps As Integer) As Boolean
            _owner = owner
            _form = New MainForm()
            ' Centers the dialog on the parent; for example, a parent at Left 100 and Width 800
            ' with a 300-wide dialog gives 100 + 400 - 150 = 350.
            _form.Location = New Point(CInt(parentForm.Left + parentForm.Width / 2 - _form.Width / 2), CInt(parentForm.Top + parentForm.Height / 2 - _form.Height / 2))
            _form.Configure(kind, steps)
            _form.Show()
            ' The flag is checked every 10 ms on the worker thread, and DoEvents keeps the dialog
            ' painting and responsive in between.
            While Not _owner._finished
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While
            _form.Close()
            _form = Nothing
            Return True
        End Function

        Protected Sub DisposeResources(ByVal disposing As Boolean)
            ' References are cleared only on the first call and only if RunDialog has run, because
            ' _owner is set there.
            If Not _disposed AndAlso _owner IsNot Nothing Then
                _owner = Nothing
                _form = Nothing
            End If
            _disposed = True
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            Me.DisposeResources(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Class
