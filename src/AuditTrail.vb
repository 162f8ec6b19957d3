''' <summary>
''' Appends one fixed-column line to the audit trail file under HomeDir, made of a timestamp,
''' OutletID, an F marker, the given text from column 30 and OutletName; errors are shown in a
''' message box.
''' </summary>
Module AuditTrail
    Public Sub add_to_audit_trail(ByRef mystring As String)

        On Error GoTo err_add_to_audit_trail

        FileOpen(1, HomeDir & audit_trail_file, OpenMode.Append)
        If True Then
            PrintLine(1, Format(Now, "dd-MMM-yy HH:mm"), TAB(20), OutletID, TAB(27), "F", TAB(30), mystring, TAB(80), OutletName)
        Else
            PrintLine(1, Format(Now, "dd-MMM-yy HH:mm"), TAB(20), OutletID, TAB(27), "B", TAB(30), mystring, TAB(80), OutletName)

        End If
err_add_to_audit_trail_end:
        FileClose()

        Exit Sub

err_add_to_audit_trail:
        MsgBox(Err.Description)
        Resume err_add_to_audit_trail_end
        Resume Next
    End Sub

End Module
