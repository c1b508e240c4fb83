' Attaches to a running Word instance through COM automation, or starts one, opens a blank
' document in it, and later releases or quits it. The two start paths share the form fields wdApp
' and pcs and differ only in how they start Word when none can be reached: one launches
' winword.exe and polls for its registration, the other creates the application object directly.
' Both first try a running WinWord process and drop a reference that no longer answers. The
' release and quit handlers clear wdApp and then force garbage collection so that the runtime
' wrapper around Word can be finalized.
Imports Microsoft.Office.Interop

Public Class Kap10_Formular
    Dim wdApp As Word.Application
    Dim pcs As Process
    Dim missing As Object = Reflection.Missing.Value

    'Word-Prozess starten
    Private Sub btnWordStart_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWordStarten_1.Click
        If GetWordInstance_1() Then
            Try         'neues leeres Dokument
                ' A blank document is added only when Version converts to 15 or more; for lower
                ' versions only the window is maximized.
                If CInt(wdApp.Version) >= 15 Then
                    wdApp.Documents.Add()
                End If
                wdApp.ActiveWindow.WindowState = Word.WdWindowState.wdWindowStateMaximize
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Function GetWordInstance_1() As Boolean
        Dim ok As Boolean = False
        Try
            ' Only the first WinWord process found is stored in pcs. If Word is running but
            ' GetActiveObject throws, the catch below shows the message and the start branch is
            ' skipped.
            Dim wdPs() As Process = Process.GetProcessesByName("WinWord")
            If wdPs.Length > 0 Then
                pcs = wdPs(0)
                wdApp = CType(Runtime.InteropServices. _
                Marshal.GetActiveObject("Word.Application"), _
                Word.Application)
            End If
            ToterVerweisVerwerfen()
            If wdApp Is Nothing Then
                Process.Start("winword.exe")
                Dim watch As New Stopwatch

                watch.Start()
                ' The loop polls without pausing until Word registers or 10 seconds pass. Each
                ' failed attempt throws and is swallowed, and the form does not respond while it
                ' waits.
                While wdApp Is Nothing And watch.ElapsedMilliseconds < 10000
                    Try
                        wdApp = CType(Runtime.InteropServices. _
                        Marshal.GetActiveObject("Word.Application"), _
                        Word.Application)
                    Catch
                    End Try
                End While
                watch.Stop()
                watch = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Success depends only on wdApp being set, so a live reference kept from an earlier click
            ' also counts as success.
            If Not wdApp Is Nothing Then
                ok = True
            End If
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Reading Caption is a probe: if the user has closed Word, the old reference is dead, throws and is dropped.
    ''' </summary>
    Private Sub ToterVerweisVerwerfen()
        Try
            Dim strTestPing As String = wdApp.Caption
        Catch
            wdApp = Nothing
        End Try
    End Sub

    Private Sub btnWordStart_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWordStarten_2.Click
        If GetWordInstance_2() Then
            Try
                ' An application object created with New stays hidden until Visible is set, so
                ' this step is needed after the second start path.
                wdApp.Visible = True 'sichtbar machen


                'neues leeres Dokument
                wdApp.Documents.Add(Visible:=True)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Function GetWordInstance_2() As Boolean
        Dim ok As Boolean = False
        Try
            Dim wdPs() As Process = Process.GetProcessesByName("WinWord")
            If wdPs.Length > 0 Then
                pcs = wdPs(0)
                wdApp = CType(Runtime.InteropServices.Marshal. _
                GetActiveObject("Word.Application"), Word.Application)
            End If
            ToterVerweisVerwerfen()
            If wdApp Is Nothing Then
                ' This path starts Word without waiting, because New returns only once the
                ' automation object exists.
                wdApp = New Word.Application
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If Not wdApp Is Nothing Then
                ok = True
            End If
        End Try
        Return ok
    End Function

    'Word freigeben
    Private Sub btnWordFreigeben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWordFreigeben.Click
        Try
            wdApp = Nothing
        Catch
        Finally
            'ist wichtig, um Speicher freizugeben
            GC.Collect()
            ' The second Collect picks up objects whose finalizers ran during the first pass.
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    'Word beenden
    Private Sub btnWordBeenden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWordBeenden.Click
        Try
            ' Errors are ignored, for example when wdApp is Nothing or Word has already closed.
            ' The user is asked about any unsaved changes.
            wdApp.Quit(Word.WdSaveOptions.wdPromptToSaveChanges)
        Catch
        End Try
        Try
            wdApp = Nothing
        Catch
        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    'Fenster schließen
    Private Sub btnSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchließen.Click
        ' Closing the form neither quits Word nor clears wdApp.
        Me.Close()
    End Sub

End Class
