Imports System.Reflection
Imports Qcal

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module FormHelpers
    ''' <summary>
    ''' Opens the main window as the program does and lets its Load handler run.
    ''' </summary>
    Function ShowMainForm() As frmQCal
        Dim form As New frmQCal
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Reads a private field of the form, such as the experiment that the last fit filled.
    ''' </summary>
    Function PrivateField(form As Object, name As String) As Object
        Return form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ''' <summary>
    ''' Raises a control's event through its protected On... method, as a key press or a slider move does.
    ''' </summary>
    Sub Raise(control As Control, onMethod As String, args As EventArgs)
        control.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub
End Module
