' Handles exceptions that nothing else catches. Debug builds leave the handler empty and keep the
' default behaviour; release builds show the exception's message and stack trace, close the main
' form and end the application.
#If _MyType <> "Empty" Then

Namespace My
    
    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
#If DEBUG Then
#Else
            MsgBox("Schwerer Ausnahmefehler." & vbNewLine &
                   "Das Programm muss beendet werden. " & vbNewLine &
                   "Bitte verständigen Sie den Support." & vbNewLine & vbNewLine &
                   "Details:" & vbNewLine &
                   e.Exception.Message & vbNewLine &
                   e.Exception.StackTrace,
                   MsgBoxStyle.Critical, "Fehler")
            Dim MyForm As SELVEVEL.frmMain = DirectCast(Me.MainForm, SELVEVEL.frmMain)
            ' Any exception from closing the form is swallowed, and the Finally still sets
            ' ExitApplication, so the application ends once the handler returns.
            Try
                MyForm.Close()
            Catch ex As Exception
            Finally
                e.ExitApplication = True
            End Try
#End If
        End Sub

    End Class

End Namespace

#End If
