Imports System.Reflection
Imports System.Threading

''' <summary>Drives the dialog and answers the modal windows it opens, as a user would.</summary>
Friend Module Ui
    ''' <summary>
    ''' Runs action. A WinForms timer closes every message box shown meanwhile (again while a nested one
    ''' keeps it open) and gives back its text once;
    ''' any other modal form is handed to answer.
    ''' </summary>
    Function Answering(action As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    For Each modalForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToArray()
                        Dim textField As FieldInfo = modalForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If textField Is Nothing Then
                            answer(modalForm)
                        Else
                            If answered.Add(modalForm) Then texts.Add(CStr(textField.GetValue(modalForm)))
                            modalForm.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    Function Click(form As Form, name As String) As List(Of String)
        Return Answering(Sub() CType(Find(form, name), Button).PerformClick())
    End Function

    Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Function Find(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Shows the dialog as the add-in's menu command does, on a thread with a WinForms message loop.</summary>
    Function OpenDialog(app As SolidWorks.Interop.sldworks.SldWorks, settingFile As String) As Form
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim dialog As New VelvoVo.CheckMassPropertyFrom(app, settingFile)
        dialog.Show()
        Return dialog
    End Function

    ''' <summary>Pumps messages until the run has ended (実行 is enabled again).</summary>
    Sub WaitForRun(form As Form)
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop Until Find(form, "btnExec").Enabled OrElse watch.Elapsed.TotalSeconds > 30
    End Sub

    Function Rows(form As Form) As String()()
        Return CType(Find(form, "ListView1"), ListView).Items.Cast(Of ListViewItem)().Select(Function(item) item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(cell) cell.Text).ToArray()).ToArray()
    End Function

    Sub ClickColumn(form As Form, column As Integer)
        GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Find(form, "ListView1"), New Object() {New ColumnClickEventArgs(column)})
    End Sub

    ''' <summary>Writes a stand-in part file, one Name=value a line.</summary>
    Sub WritePart(path As String, ParamArray lines As String())
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        File.WriteAllLines(path, lines)
    End Sub
End Module
