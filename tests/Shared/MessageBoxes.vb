''' <summary>
''' Test helper, linked into the test projects whose jobs show message boxes: runs a step and
''' answers each message box it opens (Mono's MessageBoxForm) with the given button.
''' </summary>
Friend Module MessageBoxes
    ''' <summary>Runs the step, answering each message box it opens with the button; returns their texts.</summary>
    Friend Function Answering(answer As System.Windows.Forms.DialogResult, stepToRun As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm" AndAlso o.Visible).ToList()
                                           texts.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           f.DialogResult = answer
                                       Next
                                   End Sub
            timer.Start()
            stepToRun()
        End Using
        Return texts
    End Function
End Module
