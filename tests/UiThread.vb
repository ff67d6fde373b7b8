''' <summary>
''' Runs every form test on one thread, and clicks a button while a timer on that thread reads
''' and closes each message box that the click opens.
''' </summary>
Module UiThread
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ReadOnly worker As Threading.Thread = StartWorker()

    Private Function StartWorker() As Threading.Thread
        Dim t As New Threading.Thread(Sub()
                                For Each action In work.GetConsumingEnumerable()
                                    action()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Return t
    End Function

    Sub Run(ByVal test As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New Threading.ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             test()
                         Catch e As Exception
                             failure = ExceptionDispatchInfo.Capture(e)
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>Clicks the button and returns the text of each message box it showed.</summary>
    Function ClickAndReadBoxes(ByVal button As Button) As List(Of String)
        Dim messages As New List(Of String)
        Using boxCloser As New Timer With {.Interval = 100}
            AddHandler boxCloser.Tick,
                Sub()
                    For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) Not TypeOf f Is dbMain).ToList()
                        messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            boxCloser.Start()
            button.PerformClick()
        End Using
        Return messages
    End Function
End Module
