Imports System.Reflection

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the file dialogs and message boxes that an action opens, as a person would.
''' </summary>
Friend Module Dialogs

    ''' <param name="answers">For each file dialog in turn, the path to type and accept, or Nothing to cancel.</param>
    ''' <returns>The message boxes seen, each as "caption: text".</returns>
    Public Function Run(ByVal action As Action, ByVal ParamArray answers() As String) As List(Of String)
        Dim messages As New List(Of String)
        Dim answered As New List(Of Form)
        Dim nextAnswer As Integer = 0

        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        Dim kind As String = form.GetType().Name
                        If answered.Contains(form) OrElse (kind <> "MessageBoxForm" AndAlso kind <> "DialogForm") Then
                            Continue For
                        End If
                        answered.Add(form)
                        Dim button As IButtonControl = form.AcceptButton
                        If kind = "MessageBoxForm" Then
                            messages.Add(form.Text & ": " & CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                        Else
                            Dim answer As String = answers(nextAnswer)
                            nextAnswer += 1
                            If answer Is Nothing Then
                                button = form.CancelButton
                            Else
                                form.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                            End If
                        End If
                        ' The press comes after this tick, so that a message box that it opens is
                        ' answered by the next one.
                        form.BeginInvoke(New Action(AddressOf button.PerformClick))
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return messages
    End Function

    ''' <summary>
    ''' Starts a program through its entry point, closes the window that it opens, and gives that
    ''' window's title.
    ''' </summary>
    Public Function StartAndClose(ByVal program As Assembly) As String
        Dim title As String = Nothing

        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        title = form.Text
                        form.Close()
                    Next
                End Sub
            timer.Start()
            If program.EntryPoint.GetParameters().Length = 0 Then
                program.EntryPoint.Invoke(Nothing, Nothing)
            Else
                program.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
            End If
        End Using
        Return title
    End Function

End Module
