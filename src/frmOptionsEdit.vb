Friend Class frmOptionsEdit
    Inherits System.Windows.Forms.Form

    Private Sub frmOptionsEdit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim iLooper As Integer

        ' The column order must match the second index of Options and the column numbers used in
        ' the validation handlers.
        dgvOptions.ColumnCount = 4
        'set the column header style
        With dgvOptions.ColumnHeadersDefaultCellStyle
            .BackColor = Color.Navy
            .ForeColor = Color.White
            .Font = New Font(dgvOptions.Font, FontStyle.Bold)
        End With

        With dgvOptions
            .Rows.Clear()
            .Name = "dgvOptions"
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .GridColor = Color.LightGray
            .RowHeadersVisible = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            ' Editing starts only on F2.
            .EditMode = DataGridViewEditMode.EditOnF2

            .DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 192)

            .Columns(0).Name = "IP Address"
            .Columns(0).Width = 150
            .Columns(1).Name = "Name"
            .Columns(1).Width = 180
            .Columns(2).Name = "Community"
            .Columns(2).Width = 180
            .Columns(3).Name = "Port"
            .Columns(3).Width = 100
            .MultiSelect = False

            For iLooper = 0 To UBound(Options, 1)
                .Rows.Add(Options(iLooper, 0), Options(iLooper, 1), Options(iLooper, 2), Options(iLooper, 3))
            Next
        End With
    End Sub
    Public Sub mnuSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSave.Click
        '     Save the grid into a global options array and then write options to an IRTsnmp.ini file
        Dim iLooper As Integer
        Dim iRows, iCols As Integer
        Dim iMaxArrayLim As Integer
        Dim iCtrX As Short
        Dim sValues() As String
        Dim sOutString As String
        Dim i As Integer
        Dim j As Integer

        ' if all rows in the grid are empty, shove in a specimen row
        For iLooper = 0 To dgvOptions.Rows.Count - 1
            If Len(dgvOptions(0, iLooper).Value.ToString) <> 0 Then
                Exit For
            End If
        Next iLooper
        ' This is true only when no row has an IP address, and also when the grid has no rows at
        ' all.
        If iLooper = dgvOptions.Rows.Count Then
            dgvOptions(0, 0).Value = "192.168.0.100"
            dgvOptions(1, 0).Value = ""
            dgvOptions(2, 0).Value = "0@public"
            dgvOptions(3, 0).Value = "161"
            MsgBox("The list is empty, so a default row has been inserted", MsgBoxStyle.Information, "Empty List")
        End If

        ' This needs one grid row for every Options row. The user cannot add or delete rows, so
        ' the counts stay as they were at load.
        For iLooper = 0 To UBound(Options, 1)
            For iCtrX = 0 To UBound(Options, 2)
                Options(iLooper, iCtrX) = dgvOptions(iCtrX, iLooper).Value.ToString
            Next iCtrX
        Next iLooper

        iRows = UBound(Options, 1)
        iCols = UBound(Options, 2)

        ' For 3 rows and 4 columns, iRows = 2 and iCols = 3, so (2 + 1) * (3 + 1) - 1 = 11, which
        ' gives twelve slots.
        iMaxArrayLim = (iRows + 1) * (iCols + 1) - 1

        'Make the array size enough to fit all values
        ReDim sValues(iMaxArrayLim)

        For i = 0 To iRows
            For j = 0 To iCols
                ' The grid is flattened row by row, so row 2, column 1 lands at 2 * 4 + 1 = 9.
                sValues((i * (iCols + 1)) + j) = Options(i, j)
            Next j
        Next i

        ' Convert the values to a coma delimited string
        sOutString = Join(sValues, ",")

        'Write the string to a file
        Try
            ' The old file is deleted first because FilePut in Binary mode writes over the bytes
            ' from position 1 without cutting the file short, so a shorter list would leave stale
            ' text from the last save at the end.
            If IO.File.Exists(My.Application.Info.DirectoryPath & "\IRTsnmp.ini") Then
                Kill(My.Application.Info.DirectoryPath & "\IRTsnmp.ini")
            End If
            FileOpen(1, My.Application.Info.DirectoryPath & "\IRTsnmp.ini", OpenMode.Binary)
            FilePut(1, sOutString, 1)
            FileClose(1)
        Catch
            MsgBox("The changes to Options has NOT been saved due to an unknown error", MsgBoxStyle.Information, "Error in Saving Options")
        End Try

        ' The form closes even if the write fails, and by then Options already holds the edits.
        Me.Close()
    End Sub
    ' Mono raises CellValidated before it stores the edited value, CellEndEdit after it: the rules
    ' run on both, and running them twice changes nothing.
    Private Sub dgvOptions_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvOptions.CellValidated, dgvOptions.CellEndEdit
        Dim sRow As Short = 0
        ' formatting rules
        '   1. if IP Address col
        '       1.1 if Community and/or Port are empty, fill in defaults
        '       1.2 if name is empty, fill in default
        '   2. empty name and community fields if row is empty
        '   3. Make sure community starts with "0@"

        'Stop formatting null for char 0
        If dgvOptions.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing Then
            ' Later checks call Value.ToString, which would fail on Nothing.
            dgvOptions.Item(e.ColumnIndex, e.RowIndex).Value = ""
        End If

        ' Clearing the IP address blanks the rest of the row, so no name, community or port is
        ' kept without an address.
        If Len(dgvOptions(0, e.RowIndex).Value) = 0 Then
            dgvOptions(1, e.RowIndex).Value = ""
            dgvOptions(2, e.RowIndex).Value = ""
            dgvOptions(3, e.RowIndex).Value = ""
        Else
            Select Case e.ColumnIndex
                Case 0
                    ' Set the community to default if it's blank and the IP addr col is non-empty
                    If Len(dgvOptions(2, e.RowIndex).Value.ToString) = 0 Then dgvOptions(2, e.RowIndex).Value = "0@public"

                    ' Set the port number to default if it's blank and the IP addr col is non-empty
                    If Len(dgvOptions(3, e.RowIndex).Value.ToString) = 0 Then dgvOptions(3, e.RowIndex).Value = "161"

                    ' Set the frame name to the Frame # if it's blank and the IP addr col is non-empty
                    If Len(dgvOptions(1, e.RowIndex).Value.ToString) = 0 Then dgvOptions(1, e.RowIndex).Value = "Frame " & e.RowIndex
                Case 2
                    ' A value already starting with "0@" is left unchanged. "public" becomes
                    ' "0@public".
                    If Mid(dgvOptions(2, e.RowIndex).Value.ToString, 1, 2) <> "0@" Then
                        dgvOptions(2, e.RowIndex).Value = "0@" & dgvOptions(2, e.RowIndex).Value.ToString
                    End If
            End Select
        End If
    End Sub

    Private Sub dgvOptions_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvOptions.CellValidating
        Dim iCount As Integer
        Dim sPieces() As String

        iCount = 0          ' counter to determine that the four dotted components are present in an IP address

        If e.ColumnIndex = 0 Then      ' check that the formatted value makes up an IP addr
            ' An empty address is allowed here, and the row is then cleared in CellValidated.
            If Len(e.FormattedValue) > 0 Then
                sPieces = Split(e.FormattedValue, ".")

                If UBound(sPieces, 1) = 3 Then      ' if there are four components, keep going; else iCount remains a value other than 4 and user is prompted to correct the entry
                    For iCount = 0 To UBound(sPieces, 1)
                        ' iCount reaches 4 only when every piece passes. An empty piece, as in
                        ' "1..2.3", gives Val 0 and is not "0", so it fails.
                        If sPieces(iCount) Like "*[!0-9]*" Or Val(sPieces(iCount)) > 255 Then Exit For
                        If Val(sPieces(iCount)) = 0 And Not (sPieces(iCount) = "0") Then Exit For
                    Next
                End If

                If iCount <> 4 Then
                    MsgBox("The address does not appear to be a valid IPv4 address. Please re-edit it", MsgBoxStyle.Exclamation, "Entry Needed")
                    e.Cancel = True
                End If
            End If
        ElseIf e.ColumnIndex = 2 Then
            ' Community and Port are required only on rows that have an address.
            If Len(dgvOptions.Item(0, e.RowIndex).Value.ToString) <> 0 Then
                If Len(e.FormattedValue) = 0 Then
                    MsgBox("A valid entry is required here", MsgBoxStyle.Exclamation, "Entry Needed")
                    e.Cancel = True
                End If
            End If
        ElseIf e.ColumnIndex = 3 Then
            If Len(dgvOptions.Item(0, e.RowIndex).Value.ToString) <> 0 Then
                If Len(e.FormattedValue) = 0 Then
                    MsgBox("A valid Port number is required here", MsgBoxStyle.Exclamation, "Entry Needed")
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        'exit the IO screen
        Me.Close()
    End Sub

End Class
