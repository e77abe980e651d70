Imports iMES_MainMenu.SystemFunction
Imports System.Windows.Forms
Public Class frmBasisTemplat

    ''' <summary>
    ''' 跟控件綁定的值串組合
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure FiledAndValueList
        ''' <summary>
        ''' 跟控件綁定的filedname
        ''' </summary>
        ''' <remarks></remarks>
        Dim FiledName As String

        ''' <summary>
        ''' 跟控件綁定的值串
        ''' </summary>
        ''' <remarks></remarks>
        Dim ValueList As Infragistics.Win.ValueList
    End Structure
    
    ''' <summary>
    ''' 跟控件綁定的值串組合
    ''' </summary>
    ''' <remarks></remarks>
    Private CollectionOfValueList As New List(Of FiledAndValueList)

    ''' <summary>
    ''' 建構子（無
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' 建構子（需帶入查詢widget的列名，顯示多語言後的文字
    ''' </summary>
    ''' <param name="SearchFieldNames">查詢widget的列名</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal SearchFieldNames() As String)
        ' This must chain to New() so that InitializeComponent creates the combo before
        ' SetSearchFieldName fills it.
        Me.New()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        SetSearchFieldName(SearchFieldNames)

    End Sub

    ''' <summary>
    ''' 建構子（只有issue state下拉選單
    ''' </summary>
    ''' <param name="blnIssueVisable">issue state下拉選單是否顯示</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal blnIssueVisable As Boolean)
        Me.New()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        IssueVisable = blnIssueVisable

    End Sub


    ''' <summary>
    ''' 建構子（帶入查詢widget的列名，顯示多語言後的文字，issue state下拉選單
    ''' </summary>
    ''' <param name="SearchFieldNames">查詢widget的列名，顯示多語言後的文字</param>
    ''' <param name="blnIssueVisable">issue state下拉選單是否顯示</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal SearchFieldNames() As String, ByVal blnIssueVisable As Boolean)
        ' The search fields are filled before the issue panel visibility is set; the two steps do
        ' not depend on each other.
        Me.New()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        SetSearchFieldName(SearchFieldNames)

        IssueVisable = blnIssueVisable

    End Sub

#Region "property"

    ''' <summary>
    ''' issue state下拉選單是否顯示
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property IssueVisable() As Boolean
        Get
            Return pnlIssueState.Visible
        End Get
        Set(ByVal value As Boolean)
            pnlIssueState.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' 查詢條件是否顯示
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property QueryVisable() As Boolean
        Get
            Return pnlQuery.Visible
        End Get
        Set(ByVal value As Boolean)
            pnlQuery.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' 查詢條件的欄位內容
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property SearchFieldValue() As String
        Get
            Return txtSearchFieldValue.Text
        End Get
        Set(ByVal value As String)
            txtSearchFieldValue.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Issue狀態選項
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property IssueState() As frmBasisTemplat.Issue
        Get
            Return CType(GetIssueState(), frmBasisTemplat.Issue)
        End Get
        Set(ByVal value As frmBasisTemplat.Issue)
            SetIssueState(value)
        End Set
    End Property

    ''' <summary>
    ''' 查詢條件的附屬欄位名稱
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property SearchFieldName() As String
        Get
            ' This returns "" rather than Nothing when no field is selected, so callers can
            ' concatenate the result directly.
            If cboSearchFieldName.SelectedIndex < 0 Then Return ""
            If cboSearchFieldName.SelectedItem Is Nothing Then Return ""
            Return cboSearchFieldName.SelectedItem.DataValue.ToString
        End Get
    End Property
#End Region

#Region "method"

    ''' <summary>
    ''' 取得使用者所輸入的keyword串
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CombineXMLQueryCondition() As String
        Return funCombineXMLQueryCondition()
    End Function

    ''' <summary>
    ''' 取得使用者所輸入的keyword串
    ''' </summary>
    ''' <param name="TableName">所欲查詢的Table</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CombineXMLQueryCondition_TableName(ByVal TableName As String) As String
        Return funCombineXMLQueryCondition(TableName)
    End Function

    ''' <summary>
    ''' 取得使用者所輸入的keyword串
    ''' </summary>
    ''' <param name="TableName">所欲查詢的Table</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Overloads Function funCombineXMLQueryCondition(Optional ByVal TableName As String = "Null") As String
        ' Visible also reads false while a parent or the form is hidden, so the empty-text check
        ' and both value parameters below depend on the form being shown. An empty typed value
        ' gives no condition, but a listed value skips this check.
        If txtSearchFieldValue.Visible Then
            If String.IsNullOrEmpty(txtSearchFieldValue.Text) Then Return ""
        End If

        ' With no search field selected, no condition is built at all, even if a value was
        ' entered.
        If cboSearchFieldName.SelectedIndex < 0 Then Return ""
        If cboSearchFieldName.SelectedItem Is Nothing Then Return ""

        Dim Result As String = ""

        ' The string "Null" is the default that means no table was given. For example, TableName
        ' "WO" with field "PART_NO" sends "WO.PART_NO", while the default sends just "PART_NO".
        If TableName <> "Null" Then
            Result = clsKit.CombineXMLParameter("searchfieldname", "SearchFieldName", "String", clsKit.CInput(TableName + "." + SearchFieldName), "")
        Else
            Result = clsKit.CombineXMLParameter("searchfieldname", "SearchFieldName", "String", clsKit.CInput(SearchFieldName), "")
        End If
        
        
        If txtSearchFieldValue.Visible Then
            Result += clsKit.CombineXMLParameter("searchfieldvalue", "SearchFieldValue", "String", clsKit.CInput(txtSearchFieldValue.Text), "")
        End If

        If cboSearchFieldValue.Visible Then
            ' SelectedIndex was set to 0 in cboSearchFieldName_ValueChanged when the list was
            ' attached; an empty list, or no item selected, sends an empty value.
            Result += clsKit.CombineXMLParameter("searchfieldvalue", "SearchFieldValue", "String", clsKit.CInput(If(cboSearchFieldValue.SelectedItem Is Nothing, "", cboSearchFieldValue.SelectedItem.DataValue.ToString)), "")
        End If

        Return Result
    End Function

    ''' <summary>
    ''' 取得選中的issue狀態變數值
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetIssueState() As Integer
        ' The buttons are checked in this order, so Unfrozen wins if more than one reports
        ' Checked.
        If rdoUnfrozen.Checked Then Return Issue.Unfrozen
        If rdoActive.Checked = True Then Return Issue.Active
        If rdoPending.Checked = True Then Return Issue.Pending
        If rdoUnused.Checked = True Then Return Issue.Unused
        ' defInteger means no radio button is checked. It matches no Issue member, so the IssueState
        ' property then holds an undefined value.
        Return defInteger
    End Function

    ''' <summary>
    ''' 設定issue狀態
    ''' </summary>
    ''' <param name="newIssue">issue狀態</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function SetIssueState(ByVal newIssue As Issue) As Integer
        ' A value outside the four members leaves the current selection unchanged.
        Select Case newIssue
            Case Issue.Unfrozen  ' ''數量顯示與根據Unfrozen
                rdoUnfrozen.Checked = True
            Case Issue.Active  ' ''數量顯示與根據Active
                rdoActive.Checked = True
            Case Issue.Pending  ' ''數量顯示與根據Pending
                rdoPending.Checked = True
            Case Issue.Unused  ' ''數量顯示與根據Unused
                rdoUnused.Checked = True
        End Select
    End Function

    ''' <summary>
    ''' 設定查詢widget的列名，顯示多語言後的文字
    ''' </summary>
    ''' <param name="SearchFieldNames">查詢widget的列名，顯示多語言後的文字</param>
    ''' <remarks></remarks>
    Protected Sub SetSearchFieldName(ByVal SearchFieldNames() As String)
        '和詢問欄位下拉選單
        cboSearchFieldName.Items.Clear()

        ''設定選單
        If SearchFieldNames.Length <= 0 Then Exit Sub

        For Each SearchFieldNameItem In SearchFieldNames
            ' DataValue keeps the untranslated name, and SearchFieldName returns it, so the query
            ' uses the raw column name while the user sees the translated text.
            cboSearchFieldName.Items.Add(SearchFieldNameItem, clsKit.ChgTranslateName(SearchFieldNameItem, clsGlobalVariables.gLanguageMode))
        Next


        ''設預設為第一個
        cboSearchFieldName.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' 設定查詢widget的列名，顯示多語言後的文字
    ''' </summary>
    ''' <param name="FiledName">查詢widget的列名</param>
    ''' <param name="ValueList">值串組合</param>
    ''' <remarks></remarks>
    Protected Sub SetSearchFieldValueList(ByVal FiledName As String, ByVal ValueList As Infragistics.Win.ValueList)

        Dim temp As FiledAndValueList
        temp.FiledName = FiledName
        temp.ValueList = ValueList

        ' A list for the field already selected is shown at once; any other appears when its
        ' field is chosen.
        CollectionOfValueList.Add(temp)
        If cboSearchFieldName.SelectedIndex >= 0 Then cboSearchFieldName_ValueChanged(cboSearchFieldName, EventArgs.Empty)

    End Sub

#End Region

#Region "event"

    Protected Overridable Sub rdoIssue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoUnused.CheckedChanged, rdoUnfrozen.CheckedChanged, rdoPending.CheckedChanged, rdoActive.CheckedChanged

    End Sub

    Protected Overridable Sub txtSearchFieldValue_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtSearchFieldValue.KeyPress

    End Sub

    Protected Overridable Sub btnQuery_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuery.Click

    End Sub

    Protected Overridable Sub cboSearchFieldName_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSearchFieldName.ValueChanged
        ' This resets to typed-value mode first, so a field without a registered list falls back
        ' to the text box with the "%" LIKE label. Only one of the two value editors stays
        ' visible.
        txtSearchFieldValue.Visible = True
        lblLIKE1.Visible = True
        cboSearchFieldValue.Visible = False

        For Each temp In CollectionOfValueList
            ' The names are compared without regard to case. The loop does not stop at the first
            ' match, so if one field name was registered twice, the last list added is the one
            ' shown.
            If cboSearchFieldName.Value.ToString.ToUpper = temp.FiledName.ToUpper Then
                txtSearchFieldValue.Visible = False
                lblLIKE1.Visible = False
                cboSearchFieldValue.Visible = True
                cboSearchFieldValue.ValueList = temp.ValueList
                cboSearchFieldValue.SelectedIndex = 0
            End If
        Next
    End Sub

#End Region

#Region "enum"

    ''' <summary>
    ''' Issue狀態
    ''' </summary>
    ''' <remarks></remarks>
    Protected Enum Issue
        Unused = -1
        Unfrozen = 0
        Pending = 1
        Active = 2
    End Enum

#End Region
End Class
