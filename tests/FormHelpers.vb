Imports Qcal

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the main window as the program does and lets its Load handler run.
''' </summary>
Module FormHelpers
    Function ShowMainForm() As frmQCal
        Dim form As New frmQCal
        form.Show()
        Application.DoEvents()
        Return form
    End Function
End Module
