' Lists the shared TrapData entries in a details list view and re-sorts the rows when a column
' header is clicked. Each column is a ColHeader that remembers its own sort direction. A click
' flips that flag and wraps every row in a SortWrapper tied to the clicked column. It then sorts
' the wrappers with a SortComparer and clears and re-adds the same row objects in the new order.
' The index and trap number columns are compared as decimals, all others as text.
Option Strict Off
Option Explicit On
Public Class frmShowTrapDetails
    Inherits System.Windows.Forms.Form
	
	Private Sub frmShowTrapDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		' Caps the width at the primary screen, minus a 40 pixel margin when shrinking.
		If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width - 40
	End Sub
	
	Private Sub frmShowTrapDetails_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		' Keeps the list filling the form, 31 pixels narrower and 53 pixels shorter than it.
		lvwTraps.Width = Me.Width - 31
		lvwTraps.Height = Me.Height - 53
	End Sub
	
	Private Sub frmShowTrapDetails_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		Dim index As Integer
		Dim ColH1, ColH2, ColH3, ColH4, ColH5, ColH6 As ColHeader
		Dim Item As ListViewItem
		With lvwTraps
			.Clear()
			.View = View.Details
			.LabelEdit = False
			.AllowColumnReorder = False
			.CheckBoxes = False
			.FullRowSelect = True
			.GridLines = True
			.HideSelection = False
			.ShowItemToolTips = True
			.BackColor = Color.FromArgb(255, 255, 176)
			
			' Every column starts with ascending True, so the first click on a column flips it to
			' False and sorts that column descending.
			ColH1 = New ColHeader("", 40, HorizontalAlignment.Left, True)
			ColH2 = New ColHeader("Entp", 60, HorizontalAlignment.Left, True)
			ColH3 = New ColHeader("Trap", 50, HorizontalAlignment.Left, True)
			ColH4 = New ColHeader("Name", 170, HorizontalAlignment.Left, True)
			ColH5 = New ColHeader("Variables", 300, HorizontalAlignment.Left, True)
			ColH6 = New ColHeader("Description", 450, HorizontalAlignment.Left, True)
			
			.Columns.Add(ColH1)
            .Columns.Add(ColH2)
            .Columns.Add(ColH3)
            .Columns.Add(ColH4)
            .Columns.Add(ColH5)
            .Columns.Add(ColH6)
        End With


        'Insert items
        lvwTraps.BeginUpdate()
        index = 0
        For index = 1 To UBound(TrapData)
            With TrapData(index)
                Item = New ListViewItem(CStr(index))
                ' ttiEnterprise is used as an index into MibData, so the Entp column shows that
                ' MIB entry's name.
                Item.SubItems.Add(MibData(.ttiEnterprise).mtsName)
                Item.SubItems.Add(CStr(.ttiNumber))
                Item.SubItems.Add(.ttsName)
                Item.SubItems.Add(.ttsVariables)
                Item.SubItems.Add(.ttsDescription)
                lvwTraps.Items.Add(Item)
            End With
        Next
        lvwTraps.EndUpdate()
		
	End Sub
	
	Private Sub lvwTraps_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwTraps.ColumnClick
        Dim ColH As ColHeader
		Dim i, n As Integer
		Dim MyArray As ArrayList
		Dim StrSearchable As Boolean
		StrSearchable = True
		
		
		' The cast to ColHeader holds because the Shown handler cleared the columns and added only
		' ColHeader instances.
		ColH = lvwTraps.Columns.Item(e.Column)
		ColH.ascending = Not ColH.ascending
		
		n = lvwTraps.Items.Count
		lvwTraps.BeginUpdate()
		
		MyArray = New ArrayList
		For i = 0 To n - 1
			MyArray.Add(New SortWrapper(lvwTraps.Items.Item(i), e.Column))
		Next 
		' Columns 0 and 2 hold the row index and trap number, both filled from numbers in the
		' Shown handler, so they are compared numerically rather than as text.
		If ColH.Index = 0 Or ColH.Index = 2 Then
			StrSearchable = False
		Else
			StrSearchable = True
		End If
		MyArray.Sort(0, MyArray.Count, New SortWrapper.SortComparer(ColH.ascending, StrSearchable))
		
		' The rows are removed first because a ListViewItem can belong to only one list at a time;
		' the same objects are then re-added in sorted order.
		lvwTraps.Items.Clear()
		For i = 0 To n - 1
			lvwTraps.Items.Add(CType(MyArray.Item(i), SortWrapper).sortItem)
		Next i
		
		lvwTraps.EndUpdate()
		
	End Sub
End Class

''' <summary>
''' Pairs a list row with the column being sorted so the comparer can read the cell text for that
''' column.
''' </summary>
Public Class SortWrapper
    Friend sortItem As ListViewItem
    Friend sortColumn As Integer

    Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
        sortItem = Item
        sortColumn = iColumn
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return sortItem.SubItems(sortColumn).Text
        End Get
    End Property


    ''' <summary>
    ''' Orders SortWrappers by their cell text, either as strings or as Decimals, and negates the
    ''' result for descending order; with ascending False, a pair comparing as 1 returns -1.
    ''' </summary>
    Class SortComparer
        Implements IComparer
        Dim ascending As Boolean
        Dim StrSearch As Boolean

        Sub New(ByVal asc As Boolean, ByVal StrSch As Boolean)
            ascending = asc
            StrSearch = StrSch
        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim item1 As SortWrapper = CType(x, SortWrapper)
            Dim Str1 As String
            Dim item2 As SortWrapper = CType(y, SortWrapper)
            Dim Str2 As String
            Str1 = item1.sortItem.SubItems(item1.sortColumn).Text
            Str2 = item2.sortItem.SubItems(item2.sortColumn).Text
            If StrSearch Then
                Return Str1.CompareTo(Str2) * IIf(ascending, 1, -1)
            Else
                Return CType(item1.Text, System.Decimal).CompareTo( _
                CType(item2.Text, System.Decimal)) * IIf(ascending, 1, -1)
            End If

        End Function
    End Class
End Class


Public Class ColHeader
    Inherits System.Windows.Forms.ColumnHeader
    Public ascending As Boolean
    Sub New(ByVal text As String, ByVal width As Integer, _
    ByVal align As System.Windows.Forms.HorizontalAlignment, _
    ByVal asc As Boolean)
        Me.Text = text
        Me.Width = width
        Me.TextAlign = align
        Me.ascending = asc
    End Sub
End Class
