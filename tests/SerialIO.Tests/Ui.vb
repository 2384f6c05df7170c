''' <summary>
''' Runs the tests' form work on one thread, which keeps the form's window, its timer and the
''' My.Forms instance, as the program's own main thread does.
''' </summary>
Public Module Ui
    Private ReadOnly colWork As New Collections.Concurrent.BlockingCollection(Of Action)
    Private ReadOnly thdUi As New Threading.Thread(
        Sub()
            For Each oWork As Action In colWork.GetConsumingEnumerable()
                oWork()
            Next
        End Sub)

    Public Sub Run(ByVal oWork As Action)
        SyncLock colWork
            If Not thdUi.IsAlive Then
                thdUi.IsBackground = True
                thdUi.SetApartmentState(Threading.ApartmentState.STA)
                thdUi.Start()
            End If
        End SyncLock
        Dim exFailure As Exception = Nothing
        Using evtDone As New Threading.ManualResetEventSlim
            colWork.Add(Sub()
                            Try
                                oWork()
                            Catch ex As Exception
                                exFailure = ex
                            End Try
                            evtDone.Set()
                        End Sub)
            evtDone.Wait()
        End Using
        If exFailure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(exFailure).Throw()
    End Sub

    ''' <summary>Pumps the form's events until bolDone answers True or the time is up; returns its last answer.</summary>
    Public Function PumpUntil(ByVal bolDone As Func(Of Boolean), Optional ByVal intMilliseconds As Integer = 5000) As Boolean
        Dim dteLimit As Date = Now.AddMilliseconds(intMilliseconds)
        Do
            Application.DoEvents()
            If bolDone() Then Return True
            Threading.Thread.Sleep(10)
        Loop Until Now > dteLimit
        Return bolDone()
    End Function

    ''' <summary>Shows a new frmMain as My.Forms gives it, after closing the port of the one before, and waits for Shown.</summary>
    Public Function ShowForm() As frmMain
        Serial_IO.My.Forms.frmMain.ComPort.Close()
        Serial_IO.My.Forms.frmMain = Nothing
        Dim frm As frmMain = Serial_IO.My.Forms.frmMain
        frm.Show()
        PumpUntil(Function() Not frm.lblInitializing.Visible)
        Return frm
    End Function
End Module
