<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: runs steps on the open dialogs, one a timer tick. A step that opens a message box
''' blocks, and the next tick's step runs inside it. A failing step closes every open form, and
''' Run raises it once the dialog has returned.
''' </summary>
Module Dialogs

    Function Run(Of T)(ByVal Open As Func(Of T), ByVal ParamArray Steps() As Action) As T
        Dim Failure As Exception = Nothing
        Dim NextStep As Integer = 0
        Dim StepTimer As New Timer With {.Interval = 300}
        AddHandler StepTimer.Tick,
            Sub()
                If NextStep >= Steps.Length Then StepTimer.Stop() : Return
                NextStep += 1
                Try
                    Steps(NextStep - 1)()
                Catch ex As Exception
                    If Failure Is Nothing Then Failure = ex
                    NextStep = Steps.Length
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        f.Close()
                    Next
                End Try
            End Sub
        StepTimer.Start()
        Dim Result As T = Open()
        StepTimer.Dispose()
        If Failure IsNot Nothing Then Throw New Exception("A step on the dialog failed.", Failure)
        Return Result
    End Function

    ''' <summary>The form opened last: the dialog, or a message box over it.</summary>
    Function Top() As Form
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    Function Find(Of C As Control)(ByVal Name As String) As C
        Return CType(Top().Controls.Find(Name, True)(0), C)
    End Function

End Module
