''' <summary>
''' Base dialog with Confirm, Apply and Close buttons and creator, reviser and timestamp text boxes,
''' meant for other forms to inherit and fill in. The properties and Get/Set helpers read and write
''' the controls directly, and the parameterized constructors build the controls first, then fill
''' the audit fields. On Load the form records where Confirm and Close start so that hiding Apply
''' can shift them right. Only Close does anything when clicked here; inheriting forms override the
''' Confirm and Apply handlers.
''' </summary>
Public Class frmDefTemplat

    '--設定按鈕狀態
    Protected Property btnConfirmEnabled() As Boolean
        Get
            Return Me.btnConfirm.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.btnConfirm.Enabled = Value
        End Set
    End Property
    Protected Property btnApplyEnabled() As Boolean
        Get
            Return Me.btnApply.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.btnApply.Enabled = Value
        End Set
    End Property

    'Apply 存檔按钮可見性
    Private IntBtnConfirmX As Integer
    ''' <summary>
    ''' Both X fields stay 0 until Load copies the designer positions into them.
    ''' </summary>
    Private IntBtnCloseX As Integer
    Protected Property btnApplyVisible() As Boolean
        Get
            Return Me.btnApply.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.btnApply.Visible = Value
            ' The value set decides, since a hidden form reports every button as not visible.
            If Value = True Then
                Me.btnConfirm.Location = New System.Drawing.Point(IntBtnConfirmX, Me.btnConfirm.Location.Y)
                Me.btnClose.Location = New System.Drawing.Point(IntBtnCloseX, Me.btnClose.Location.Y)
            Else
                ' Positions come from the saved base X, not the current one, so toggling never
                ' accumulates: a Confirm saved at 200 goes to 294 when hidden and back to 200 when
                ' shown. If this runs before Load, the base is 0 and the buttons land at 94.
                Me.btnConfirm.Location = New System.Drawing.Point(IntBtnConfirmX + 94, Me.btnConfirm.Location.Y)
                Me.btnClose.Location = New System.Drawing.Point(IntBtnCloseX + 94, Me.btnClose.Location.Y)
            End If
        End Set
    End Property

    Protected Property btnCloseEnabled() As Boolean
        Get
            Return Me.btnClose.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.btnClose.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Same text box as SetCreator/GetCreator, so either style of access sees the same value.
    ''' </summary>
    Protected Property Creator() As String
        Get
            Return Me.txtCreator.Text
        End Get
        Set(ByVal Value As String)
            Me.txtCreator.Text = Value
        End Set
    End Property

    Protected Property Reviser() As String
        Get
            Return Me.txtReviser.Text
        End Get
        Set(ByVal Value As String)
            Me.txtReviser.Text = Value
        End Set
    End Property

    '--Creator
    Protected Sub SetCreator(ByVal Creator As String)
        Me.txtCreator.Text = Creator
    End Sub
    Protected Function GetCreator() As String
        Return Me.txtCreator.Text
    End Function

    '--Reviser
    Protected Sub SetReviser(ByVal Reviser As String)
        Me.txtReviser.Text = Reviser
    End Sub
    Protected Function GetReviser() As String
        Return Me.txtReviser.Text
    End Function

    '--CreateDate
    Protected Sub SetCreateDate(ByVal CreateDate As Date)
        ' The date is stored only as formatted text; GetCreateDate returns that string, not a
        ' Date.
        Me.txtCreateDate.Text = Format(CreateDate, "yyyy/MM/dd HH:mm:ss")
    End Sub
    Protected Function GetCreateDate() As String
        Return Me.txtCreateDate.Text
    End Function

    '--ReviseDate
    Protected Sub SetReviseDate(ByVal ReviseDate As Date)
        Me.txtReviseDate.Text = Format(ReviseDate, "yyyy/MM/dd HH:mm:ss")
    End Sub
    Protected Function GetReviseDate() As String
        Return Me.txtReviseDate.Text
    End Function
    ''' <summary>
    ''' After this GetReviseDate returns an empty string, which derived forms can use for a record
    ''' never revised.
    ''' </summary>
    Protected Sub ClearReviseDate()
        Me.txtReviseDate.Text = ""
    End Sub

    ''' <summary>
    ''' Me.New() must run first so InitializeComponent has created the text boxes before they are
    ''' written.
    ''' </summary>
    Protected Sub New(ByVal Creator As String, ByVal CreateDate As Date)
        Me.New()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        SetCreator(Creator)
        SetCreateDate(CreateDate)
    End Sub

    Protected Sub New(ByVal Creator As String, ByVal CreateDate As Date, ByVal Reviser As String, ByVal ReviseDate As Date)
        Me.New()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        SetCreator(Creator)
        SetCreateDate(CreateDate)
        SetReviser(Reviser)
        SetReviseDate(ReviseDate)
    End Sub

    Protected Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
    End Sub

    ''' <summary>
    ''' Empty here; an inheriting form overrides it to do the confirm work.
    ''' </summary>
    Protected Overridable Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click

    End Sub

    ''' <summary>
    ''' Overrides that still want the form closed must call Close or the base method themselves.
    ''' </summary>
    Protected Overridable Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Protected Overridable Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

    End Sub

    ''' <summary>
    ''' Runs after the constructors, so the recorded X values are the designer layout.
    ''' </summary>
    Private Sub frmDefTemplat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IntBtnConfirmX = btnConfirm.Location.X
        IntBtnCloseX = btnClose.Location.X
    End Sub

End Class
