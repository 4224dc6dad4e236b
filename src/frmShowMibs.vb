' Shows every MIB entry from the shared MibData array in a details list view, one row per entry,
' with its dotted OID, name, syntax, access and description. The list is rebuilt each time the
' form is shown. The first column stores the entry's MibData index as text, which the mouse
' handler later reads back to fetch enumeration values. Typing in the find box scrolls the list to
' the first matching OID-syntax entry, which relies on rows having been added in MibData order.
' Clicking an Enum cell in the Syntax column pops up a menu listing that entry's enumeration
' values.
Option Strict Off
Option Explicit On
Public Class frmShowMibs
    Inherits System.Windows.Forms.Form
    Private Sub txtFind_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFind.TextChanged
		Dim Index As Short
		If Len(txtFind.Text) > 0 Then
            ' MibData is used from index 1, and entry N is list row N-1 because rows are added in
            ' that order. The first entry with syntax OID, OID element 7 above 1 and a name
            ' containing the typed text wins.
            For Index = 1 To UBound(MibData)
                If (MibData(Index).mtiSyntax = synOID) And (MibData(Index).mtiOID(7) > 1) And (InStr(MibData(Index).mtsName, txtFind.Text) > 0) Then Exit For
			Next 
			' After Exit For, Index is the matching entry; if the loop ran out, Index is UBound +
			' 1 and the list is left where it is.
			If Index <= UBound(MibData) Then lvwMibs.TopItem = lvwMibs.Items(Index - 1)
		End If
	End Sub
	Private Sub txtFind_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFind.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' Only backspace, minus, dot and digits pass; any other key is turned into character 0 and
		' marked handled so it never reaches the text box.
		Select Case KeyAscii
			Case 8, 45, 46, 48 To 57 'BackSpace,Minus,Dot,Numbers
			Case Else
                KeyAscii = 0
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then eventArgs.Handled = True
    End Sub

    Private Sub frmShowMibs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps the form no wider than the primary screen, leaving a 20 pixel margin when it has
        ' to shrink.
        If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width - 20
    End Sub

    Private Sub frmShowMibs_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The list tracks the form width with a 20 pixel margin; its height is not changed here.
        lvwMibs.Width = Me.Width - 20
    End Sub

    Private Sub frmShowMibs_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim index As Integer
        Dim ColH1, ColH2, ColH3, ColH4, ColH5, ColH6 As ColumnHeader
        Dim Item As ListViewItem
        Dim ItemText As String
        Dim SelText As String
        Dim SynText As String
        Dim i As Integer
        With lvwMibs
            ' Clear removes columns as well as rows, so showing the form again rebuilds both
            ' without duplicates.
            .Clear()
            .View = View.Details
            .LabelEdit = False
            .AllowColumnReorder = True
            .CheckBoxes = False
            .FullRowSelect = True
            .GridLines = True
            .HideSelection = False
            .ShowItemToolTips = True
            .BackColor = Color.FromArgb(255, 255, 176)

            ColH1 = New ColumnHeader
            ColH1.Text = "" : ColH1.Width = 40
            ColH2 = New ColumnHeader
            With ColH2
                .Text = "OID" : .Width = 180
            End With
            ColH3 = New ColumnHeader
            With ColH3
                .Text = "Name" : .Width = 120
            End With
            ColH4 = New ColumnHeader
            With ColH4
                .Text = "Syntax" : .Width = 70
            End With
            ColH5 = New ColumnHeader
            With ColH5
                .Text = "Access" : .Width = 60
            End With
            ColH6 = New ColumnHeader
            With ColH6
                .Text = "Description" : .Width = 610
            End With

            .Columns.Add(ColH1) : .Columns.Add(ColH2) : .Columns.Add(ColH3)
            .Columns.Add(ColH4) : .Columns.Add(ColH5) : .Columns.Add(ColH6)
        End With 'lvwmibs

        'Insert items
        lvwMibs.BeginUpdate()
        index = 0
        For index = 1 To UBound(MibData)
            With MibData(index)
                ' Builds the dotted OID: element 0 holds the element count, and elements 2 onward
                ' are appended after a fixed "1.3" prefix. For example, a count of 4 with elements
                ' 2 to 4 being 6, 1, 2 gives "1.3.6.1.2"; a count below 2 leaves just "1.3".
                SelText = "1.3"
                For i = 2 To .mtiOID(0)
                    SelText = SelText & "." & CStr(.mtiOID(i))
                Next
                Select Case .mtiSyntax
                    Case synStr : SynText = "OCTET"
                    Case synDstr : SynText = "DisplayStr"
                    Case synInt : SynText = "Integer"
                    Case synNull : SynText = "Null"
                    Case synOID : SynText = "OID"
                    Case synEnum : SynText = "Enum"
                    Case synSeq : SynText = "Sequence"
                    Case synCtr : SynText = "Counter"
                    Case synIP : SynText = "IPAddress"
                    Case synTime : SynText = "Time"
                    Case synPhys : SynText = "PhysAddress"
                    ' Unknown syntax codes are shown as their number, and unknown access codes
                    ' below leave the Access cell empty.
                    Case Else : SynText = CStr(.mtiSyntax)
                End Select
                Select Case .mtsAccess
                    Case accNone : ItemText = "None"
                    Case accRead : ItemText = "Read"
                    Case accBoth : ItemText = "Both"
                    Case accWrite : ItemText = "Write"
                    Case Else : ItemText = ""
                End Select
                ' The first cell holds the MibData index, which lvwMibs_MouseUp converts back with
                ' CInt, and which places entry N at row N - 1 for the find box.
                Item = New ListViewItem(CStr(index))
                Item.SubItems.Add(SelText)
                Item.SubItems.Add(.mtsName)
                Item.SubItems.Add(SynText)
                Item.SubItems.Add(ItemText)
                Item.SubItems.Add(.mtsDescription)
                lvwMibs.Items.Add(Item)
            End With
        Next
        lvwMibs.EndUpdate()
    End Sub

    Private Sub lvwMibs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwMibs.MouseUp
        Dim Items() As String
        Dim w, ColIndex As Integer
        Dim HitTestInfo As ListViewHitTestInfo
        Dim DatTxt As String


        w = 0
        'Takes appropiate action after clicking on syntax part
        HitTestInfo = lvwMibs.HitTest(e.Location) 'Location to check
        If HitTestInfo.Item Is Nothing Then Exit Sub
        ' IndexOf gives the clicked subitem's position, where 3 is the Syntax column; any other
        ' result is ignored.
        ColIndex = HitTestInfo.Item.SubItems.IndexOf(HitTestInfo.SubItem)
        If ColIndex = 3 Then
            With HitTestInfo.Item
                If .SubItems(ColIndex).Text = "Enum" Then
                    DatTxt = MibData(CInt(.Text)).mtsEnum
                    For w = 1 To Len(DatTxt)
                        ' Control characters such as line breaks become spaces before the text is
                        ' split on commas and each piece is trimmed, so "a," followed by a line
                        ' break and "b" yields the entries "a" and "b".
                        If Mid(DatTxt, w, 1) < " " Then Mid(DatTxt, w, 1) = " "
                    Next
                    Items = Split(DatTxt, ",")
                    For w = 0 To UBound(Items)
                        Items(w) = Items(w).Trim
                    Next
                    cmsEnum.Items.Clear()
                    For w = 0 To UBound(Items)
                        cmsEnum.Items.Add(Items(w))
                    Next
                    ' The menu opens 20 pixels right of the click point, in list view coordinates.
                    cmsEnum.Show(lvwMibs, New Point(e.X + 20, e.Y))
                End If
            End With
        End If
    End Sub

End Class
