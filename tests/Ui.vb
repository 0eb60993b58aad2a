''' <summary>
''' Runs test steps on one thread that owns the forms, as the program's own UI thread does; the
''' program's default form instances belong to that thread.
''' </summary>
Public Module Ui
    Private ReadOnly jobs As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly thread As New Threading.Thread(Sub()
                                                        For Each job As Action In jobs.GetConsumingEnumerable()
                                                            job()
                                                        Next
                                                    End Sub) With {.IsBackground = True}

    Public Sub Run(job As Action)
        SyncLock jobs
            If Not thread.IsAlive Then thread.Start()
        End SyncLock
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim
        jobs.Add(Sub()
                     Try
                         job()
                     Catch ex As Exception
                         failure = ex
                     End Try
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Answers the modal boxes that open next, one button text each, from inside their loop as a
    ''' user would; a file dialog first gets the file name typed in. Returns the boxes' titles and texts.
    ''' </summary>
    Public Function Answer(action As Action, buttons As String(), Optional fileName As String = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim box As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If box.GetType().Namespace <> "System.Windows.Forms" OrElse seen.Count = buttons.Length Then Return
                                   Dim controls As Control() = box.Controls.Cast(Of Control)().ToArray()
                                   If fileName IsNot Nothing Then controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                   Dim text As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                   seen.Add(box.Text & ": " & If(text Is Nothing, "", text.GetValue(box)))
                                   controls.OfType(Of Button)().First(Function(b) b.Text = buttons(seen.Count - 1)).PerformClick()
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Assert.Equal(buttons.Length, seen.Count)
        Return seen
    End Function
End Module
