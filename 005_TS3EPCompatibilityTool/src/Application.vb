Namespace My

    ''' <summary>
    ''' The program's start: My.Application runs Form1 as the main window.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TS3.EPCompatibilityTool.Form1
        End Sub

    End Class

End Namespace
