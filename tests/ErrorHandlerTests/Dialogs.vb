<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: runs steps on the open dialogs, one a timer tick. A step that opens a message box
''' blocks, and the next step runs inside it, on a timer of its own. A failing step closes every
''' open form, and Run raises it once the dialog has returned.
''' </summary>
Module Dialogs

    Private Failure As Exception

    Function Run(Of T)(ByVal Open As Func(Of T), ByVal ParamArray Steps() As Action) As T
        Failure = Nothing
        Schedule(Steps, 0)
        Dim Result As T = Open()
        If Failure IsNot Nothing Then Throw New Exception("A step on the dialog failed.", Failure)
        Return Result
    End Function

    Private Sub Schedule(ByVal Steps() As Action, ByVal Index As Integer)
        If Index >= Steps.Length Then Return
        Dim StepTimer As New Timer With {.Interval = 300}
        AddHandler StepTimer.Tick,
            Sub()
                StepTimer.Dispose()
                If Failure IsNot Nothing Then Return
                Schedule(Steps, Index + 1)
                Try
                    Steps(Index)()
                Catch ex As Exception
                    Failure = ex
                    For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                        f.Close()
                    Next
                End Try
            End Sub
        StepTimer.Start()
    End Sub

    ''' <summary>The form opened last: the dialog, or a message box over it.</summary>
    Function Top() As Form
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    Function Find(Of C As Control)(ByVal Name As String) As C
        Return CType(Top().Controls.Find(Name, True)(0), C)
    End Function

    ''' <summary>The text of the message box on top, which Mono's message box form keeps in a field.</summary>
    Function MessageText() As String
        Return CStr(Top().GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Top()))
    End Function

End Module
