Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: one Windows Forms thread with its own message loop, so that the forms' Invoke
''' calls from worker threads are served while a test waits, and a closer for modal boxes.
''' </summary>
Public Module Ui
    Private marshal As Control

    Public Function Run(Of T)(f As Func(Of T)) As T
        If marshal Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim th As New Thread(Sub()
                                     marshal = New Control()
                                     marshal.CreateControl()
                                     Dim unused = marshal.Handle
                                     ready.Set()
                                     ' Application.Exit (the tray's Exit) ends the loop: start it again.
                                     While True
                                         Application.Run(New ApplicationContext())
                                     End While
                                 End Sub)
            th.IsBackground = True
            th.SetApartmentState(ApartmentState.STA)
            th.Start()
            ready.WaitOne()
        End If
        Return CType(marshal.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Run(Function()
                a()
                Return True
            End Function)
    End Sub

    ''' <summary>Calls a member that the form keeps Private, as its own events do.</summary>
    Public Function Private_(target As Object, name As String, ParamArray args As Object()) As Object
        Dim flags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim t = If(TypeOf target Is Type, DirectCast(target, Type), target.GetType())
        Dim inst = If(TypeOf target Is Type, Nothing, target)
        Dim f = t.GetField(name, flags)
        If f IsNot Nothing Then
            If args.Length = 1 Then f.SetValue(inst, args(0))
            Return f.GetValue(inst)
        End If
        Dim p = t.GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(inst)
        While t IsNot Nothing
            Dim m = t.GetMethods(flags).FirstOrDefault(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
            If m IsNot Nothing Then Return m.Invoke(inst, args)
            t = t.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>Waits on the test thread until the condition, read on the UI thread, holds.</summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim until = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            If Run(cond) Then Return True
            Thread.Sleep(50)
        End While
        Return False
    End Function
End Module

''' <summary>
''' Answers every message box and input box that opens on the UI thread, and keeps its caption and text.
''' </summary>
Public Class BoxCloser
    Implements IDisposable
    Public ReadOnly Seen As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private ReadOnly timer As System.Threading.Timer

    Public Sub New(Optional answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        timer = New System.Threading.Timer(AddressOf Tick, Nothing, 100, 100)
    End Sub

    Private Sub Tick(state As Object)
        Try
            Ui.Run(Sub()
                       For Each frm In Application.OpenForms.Cast(Of Form)().ToList()
                           If frm.Modal AndAlso frm.Visible AndAlso frm.GetType().Assembly IsNot GetType(ZenriRo.frmRegister).Assembly Then
                               SyncLock Seen
                                   Seen.Add(frm.Text & ": " & If(frm.GetType().Name = "MessageBoxForm", CStr(Ui.Private_(frm, "msgbox_text")), ""))
                               End SyncLock
                               frm.DialogResult = Answer
                           End If
                       Next
                   End Sub)
        Catch
        End Try
    End Sub

    Public Function Texts() As String
        SyncLock Seen
            Return String.Join(Environment.NewLine, Seen)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
