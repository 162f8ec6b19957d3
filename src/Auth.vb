''' <summary>
''' Lets the user pick a handheld unit whose authorisation files exist under HomeDir\hhprogs, then
''' copies that unit's files to the fixed names the programs read. copy_hhauth_file sets hh_prefix
''' and then calls get_auths, which scans unit numbers 1 to Z_Max_HH_Number and returns the list of
''' units found with the lowest and highest number. The chosen number comes back through hh_num. A
''' cancel or a failure shows a message and returns False.
''' </summary>
Module Auth
    Public Function copy_hhauth_file(ByRef hh_num As String) As Short

        ' Purpose: Copy the hh_auth(unit_num).txt file to the programs directory so the correct call screens are used
        ' Return:   TRUE/FALSE

        On Error GoTo err_copy_hhauth_file
        ' Preset to False so that a cancel, an empty list or an error raised in any later step
        ' returns False.
        copy_hhauth_file = False

        Dim unit_num As Short
        Dim user_text As String = ""
        Dim first_unit As Short

        Dim dum_unit As String
        Dim user_choice As String

        hh_num = ""

        user_choice = ""
        'See which authorisation files are available

        hh_prefix = "hh"

        ' get_auths builds its file names from hh_prefix, so hh_prefix must be set before this
        ' call.
        If get_auths(unit_num, user_text, first_unit) Then
            ' unit_num holds the highest number found, so it is 1 only when unit 1 is the sole
            ' file and no prompt is needed.
            If unit_num = 1 Then
                hh_num = 1
            Else
                ' user_choice is the loop sentinel: an empty value means ask again, and "a" ends
                ' the loop after a cancel or a valid pick; a cancel leaves hh_num empty so nothing
                ' is copied.
                Do Until user_choice <> ""
                    user_choice = InputBox("Type the number of the Unit for authorisation" & vbCrLf & vbCrLf & user_text, "Authorisation", CStr(first_unit))
                    If user_choice = "" Then
                        MsgBox("Authorise cancelled")
                        user_choice = "a"
                    ElseIf Not (IsNumeric(user_choice)) Or Len(user_choice) > 2 Or Val(user_choice) < 1 Or Val(user_choice) > Z_Max_HH_Number Then
                        MsgBox("You must input a whole number between 1 and " & Z_Max_HH_Number)
                        user_choice = ""
                    Else
                        dum_unit = HomeDir & "\hhprogs\" & hh_prefix & "_auth" & user_choice & ".txt"
                        If file_exists(dum_unit) = False Then
                            MsgBox("Authorisation file not found for StockMate " & user_choice)
                            user_choice = ""
                        Else
                            hh_num = user_choice
                            user_choice = "a"
                        End If
                    End If
                Loop

            End If

            'Copy the file

            If hh_num <> "" Then
                Main.update_status("***************************")
                Main.update_status("Authorising handheld " & hh_num)
                FileCopy(HomeDir & "\hhprogs\hh_auth" & hh_num & ".txt", HomeDir & "\hhprogs\hh_auth.txt")
                FileCopy(HomeDir & "\hhprogs\" & hh_prefix & "_auth" & hh_num & ".txt", HomeDir & "\hhprogs\hhnum" & hh_num)
                ' If this hf_auth file is missing, FileCopy raises an error; the two copies above
                ' stay in place but the function returns False.
                FileCopy(HomeDir & "\hhprogs\hf_auth" & hh_num & ".txt", HomeDir & "\hhprogs\hf_auth.txt")
                copy_hhauth_file = True
            End If
        Else
            MsgBox("There are no authorisation files available", MsgBoxStyle.Critical, "Authorise")

        End If


err_copy_hhauth_file_end:
        Exit Function

err_copy_hhauth_file:
        MsgBox(Err.Description)
        Resume err_copy_hhauth_file_end
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True when at least one auth file exists; for files 1, 3 and 4 it sets num_text to
    ''' "1, 3, 4", first_num to 1 and max_num to 4.
    ''' </summary>
    Private Function get_auths(ByRef max_num As Short, ByRef num_text As String, ByRef first_num As Short) As Short
        Dim unit_num As Short
        Dim first_unit_set As Short
        Dim dum_unit As String
        Dim duplicates As String

        On Error GoTo get_auths_error
        get_auths = False
        unit_num = 1

        num_text = ""
        duplicates = ""

        For unit_num = 1 To Z_Max_HH_Number

            dum_unit = HomeDir & "\hhprogs\" & hh_prefix & "_auth" & unit_num & ".txt"

            If file_exists(dum_unit) = True Then
                If first_unit_set Then
                    num_text = num_text & ", " & unit_num
                    max_num = unit_num
                Else
                    num_text = unit_num
                    max_num = unit_num
                    first_num = unit_num
                    first_unit_set = True
                End If
                ' Checks for the same unit under the prefix without the underscore, such as
                ' hhauth3.txt; units that have both names are collected for the warning below.
                dum_unit = HomeDir & "\hhprogs\" & hh_prefix & "auth" & unit_num & ".txt"
                If file_exists(dum_unit) Then
                    duplicates = duplicates & " " & unit_num
                End If

            End If
        Next

        If Len(num_text) > 0 Then
            ' Auth files exist
            get_auths = True
        End If

        If duplicates <> "" Then
            MsgBox("Warning!" & vbCr & vbCr & "Duplicate authorisation files for Psion and WinCE" & vbCr & vbCr & duplicates, MsgBoxStyle.Exclamation, "Authorise")

        End If


get_auths_end:
        Exit Function

get_auths_error:
        MsgBox(Err.Description)
        Resume get_auths_end
        Resume Next

    End Function
End Module
