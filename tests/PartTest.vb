Imports System.Reflection

' The add-in keeps its application and dialog in shared state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts behind the licence check: a copy of the sample part in a folder of its own,
''' open in a stand-in application that the add-in's modules use, as ConnectToSW would set it.
''' </summary>
Public MustInherit Class PartTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Protected ReadOnly PartPath As String = Path.Combine(Folder, "sample.sldprt")
    Protected ReadOnly App As New SldWorks("33.0.0")
    Protected ReadOnly Part As ModelDoc2
    Private dialog As frmMainC

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.sldprt"), PartPath)
        Part = App.OpenDoc6(PartPath, 1, 1, "", 0, 0)
        swApplication = App
        frmMainC.DefInstance = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog?.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Opens the take-apart dialog, without waiting on it as ShowDialog would.</summary>
    Protected Function OpenDialog() As frmMainC
        dialog = frmMainC.DefInstance
        dialog.Show()
        Return dialog
    End Function

    ''' <summary>Reads a part file as a new session of the host would.</summary>
    Protected Shared Function Open(filePath As String) As ModelDoc2
        Return New SldWorks("33.0.0").OpenDoc6(filePath, 1, 1, "", 0, 0)
    End Function

    ''' <summary>Runs action while a timer hands each modal dialog that it opens to answer, once.</summary>
    Protected Shared Sub WithDialogs(action As Action, answer As Action(Of Form))
        Dim seen As New HashSet(Of Form)
        Using timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each shown In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso seen.Add(f)).ToList()
                                           answer(shown)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' Runs action and answers the message boxes that it shows with answers in turn (OK when none
    ''' is left), giving back "caption: text" of each.
    ''' </summary>
    Protected Shared Function Answering(action As Action, ParamArray answers As DialogResult()) As List(Of String)
        Dim shown As New List(Of String)
        WithDialogs(action, Sub(box)
                                Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                shown.Add(box.Text & ": " & CStr(text))
                                box.DialogResult = If(shown.Count <= answers.Length, answers(shown.Count - 1), DialogResult.OK)
                            End Sub)
        Return shown
    End Function

    ''' <summary>Raises a control's event through its protected On... method, as a click or key does.</summary>
    Protected Shared Sub Raise(target As Control, onEvent As String, args As EventArgs)
        target.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub
End Class
