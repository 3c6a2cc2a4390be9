Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests that drive a window: device stand-ins (stubs/renmerio_stick.py) on their own
''' /dev/ttyUSBn, the window on this thread, and the teardown of both.
''' </summary>
Public MustInherit Class WindowTest
    Implements IDisposable

    Protected ReadOnly strStubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
    Private ReadOnly lstSticks As New List(Of Process)
    Private ReadOnly lstForms As New List(Of Form)

    ''' Starts a stand-in linked at /dev/ttyUSB<n> (COMn) and waits until it is ready.
    Protected Function startStick(ByVal n As Integer, Optional ByVal strArgs As String = "") As Process
        Return startPython(Path.Combine(strStubs, "renmerio_stick.py") & " " & n & " " & strArgs)
    End Function

    ''' Starts python3 with these arguments and waits until it prints "ready".
    Protected Function startPython(ByVal strArgs As String) As Process
        Dim psi As New ProcessStartInfo("python3", strArgs)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Dim p As Process = Process.Start(psi)
        Assert.Equal("ready", p.StandardOutput.ReadLine())
        lstSticks.Add(p)
        Return p
    End Function

    ''' SIGTERM, so that the stand-in unlinks its port.
    Protected Shared Sub stopStick(ByVal p As Process)
        If (Not p.HasExited) Then
            Process.Start("kill", p.Id.ToString()).WaitForExit()
            p.WaitForExit()
        End If
    End Sub

    ''' Shows a window as the program's message loop would: its thread posts through the window.
    Protected Function show(Of T As {Form, New})() As T
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim frm As New T()
        lstForms.Add(frm)
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' Runs the window's messages until cond holds; False after iMs.
    Protected Shared Function waitFor(ByVal cond As Func(Of Boolean), Optional ByVal iMs As Integer = 8000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until cond()
            If (sw.ElapsedMilliseconds > iMs) Then
                Return False
            End If
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
        Return True
    End Function

    Protected Shared Sub pump(ByVal iMs As Integer)
        waitFor(Function() False, iMs)
    End Sub

    ''' Runs action, which opens a message box; closes the box and returns its text.
    Protected Shared Function answerMsgBox(ByVal action As Action) As String
        Dim strText As String = Nothing
        Dim tm As New Windows.Forms.Timer()
        tm.Interval = 50
        AddHandler tm.Tick, Sub()
                                For Each frm As Form In Application.OpenForms
                                    Dim fld As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                    If (fld IsNot Nothing) Then
                                        strText = fld.GetValue(frm)
                                        frm.Close()
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
        action()
        waitFor(Function() strText IsNot Nothing, 3000)
        tm.Stop()
        Return strText
    End Function

    ''' Raises a control's protected event method, as a user's action would.
    Protected Shared Sub raise(ByVal ctl As Control, ByVal strMethod As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {e})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each frm As Form In lstForms
            ' The first entry closes CalraRia's port; the programmer's timer closes its own.
            CType(frm.Controls.Find("cmbComPort", True)(0), ComboBox).SelectedIndex = 0
            pump(200)
            frm.Close()
        Next
        For Each p As Process In lstSticks
            stopStick(p)
        Next
    End Sub
End Class
