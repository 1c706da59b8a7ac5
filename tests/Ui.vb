<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's modal windows from a timer on the thread that shows them.
''' </summary>
Friend Module Ui

    ''' <summary>
    ''' Calls open, which shows a modal window, and hands each window that then comes on top
    ''' to the next step. A failing step, or a window left waiting for 20 seconds, closes all
    ''' windows, and the failure is thrown once open has returned.
    ''' </summary>
    Friend Sub Drive(ByVal open As Action, ByVal ParamArray steps As Action(Of Form)())
        Dim failure As Exception = Nothing
        Dim done As Integer = 0
        Dim handled As Form = Nothing
        Dim started As Date = Now
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                    If failure Is Nothing AndAlso (top Is Nothing OrElse top Is handled OrElse done = steps.Length) Then
                        If (Now - started).TotalSeconds < 20 Then Return
                        failure = New TimeoutException("Window left open: " & If(top Is Nothing, "none", top.Text))
                    End If
                    If failure IsNot Nothing Then
                        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                            frm.Close()
                        Next
                        Return
                    End If
                    handled = top
                    Dim [step] As Action(Of Form) = steps(done)
                    done += 1
                    ' Posted, not called: Mono's timer does not tick again until this handler
                    ' returns, and a window that the step opens needs its ticks.
                    top.BeginInvoke(
                        Sub()
                            Try
                                [step](top)
                            Catch ex As Exception
                                failure = ex
                            End Try
                        End Sub)
                End Sub
            timer.Start()
            open()
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.Equal(steps.Length, done)
    End Sub

    ''' <summary>
    ''' Runs act with the user interface language of this thread set to the given culture.
    ''' </summary>
    Friend Sub InLanguage(ByVal name As String, ByVal act As Action)
        Dim before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(name)
        Try
            act()
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

    ''' <summary>
    ''' The texts of a message box: its title and the strings that its own class holds, where
    ''' Mono's message box keeps the text that it draws.
    ''' </summary>
    Friend Function TextOf(ByVal frm As Form) As String
        Dim texts As New List(Of String) From {frm.Text}
        For Each field In frm.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If field.FieldType Is GetType(String) Then texts.Add(field.GetValue(frm))
        Next
        Return String.Join(vbLf, texts)
    End Function

End Module
