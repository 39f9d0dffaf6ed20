Imports System.Reflection

''' <summary>
''' Presses a button of the window as a user does and answers the modal windows that the click
''' opens, from a timer that ticks inside their modal loops (Mono's file dialogs and message boxes).
''' </summary>
Public Module Ui

    ''' <summary>
    ''' Each file dialog gets the next of file_names typed into its file-name box, with the entry of
    ''' its type list whose pattern fits the name's extension, and is confirmed; a dialog that no
    ''' name is left for is cancelled. Each message box is answered with its first button (OK,
    ''' Yes). Returns what was met, in order: a dialog's title, a message box's text.
    ''' </summary>
    Public Function Press(ByVal window As Form, ByVal button As String, ByVal ParamArray file_names As String()) As List(Of String)
        Dim met As New List(Of String)
        Dim dialogs As Integer = 0
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each modal As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                    If modal.GetType().Name = "MessageBoxForm" Then
                        met.Add(CStr(modal.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(modal)))
                        modal.Controls.OfType(Of Button)().First().PerformClick()
                        Continue For
                    End If
                    Dim controls As List(Of Control) = modal.Controls.Cast(Of Control)().ToList()
                    Dim file_name As String = file_names.ElementAtOrDefault(dialogs)
                    dialogs += 1
                    met.Add(modal.Text)
                    ' The dialog's plain combo boxes: its type list, then its file-name box.
                    Dim boxes As List(Of Control) = controls.Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                    Dim answer As String = "Cancel"
                    If file_name IsNot Nothing Then
                        Dim types As ComboBox = CType(boxes(0), ComboBox)
                        Dim fitting As Integer = types.Items.Cast(Of Object)().ToList().FindIndex(Function(t) t.ToString().Contains("*" & Path.GetExtension(file_name) & ")"))
                        If fitting >= 0 Then types.SelectedIndex = fitting
                        boxes(1).Text = file_name
                        answer = controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").Text
                    End If
                    ' Pressed after this tick, so that a window that it opens is met by a later tick.
                    Dim confirm As Button = controls.OfType(Of Button)().First(Function(b) b.Text = answer)
                    modal.BeginInvoke(New MethodInvoker(AddressOf confirm.PerformClick))
                Next
            End Sub
        ' Mono's file dialogs open in the folder used last and make thumbnails of its pictures on a
        ' thread that can deadlock with the dialog's closing: they start in an empty folder instead.
        Dim start As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "WSQVisualBasicNETCE.Tests.dialogs")).FullName
        GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig").GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", start})
        timer.Start()
        Try
            CType(window.Controls(button), Button).PerformClick()
        Finally
            timer.Stop()
        End Try
        Return met
    End Function

End Module
