<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' *** Answers the forms that a call shows, as a user would: a Windows Forms timer acts on each form that opens
Module Dialogs

    Function ShowingForms(ByVal answer As Action(Of Form), ByVal work As Action) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Answered As New HashSet(Of Form)
        Using Clock As New Timer With {.Interval = 100}
            AddHandler Clock.Tick, Sub()
                                       For Each Shown As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Shown.Visible AndAlso Answered.Add(Shown) Then
                                               Seen.Add(Shown.GetType().Name)
                                               answer(Shown)
                                           End If
                                       Next
                                   End Sub
            Clock.Start()
            work()
        End Using
        Return Seen
    End Function

End Module
