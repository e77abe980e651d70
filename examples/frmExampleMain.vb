Imports iMESMainMenu

''' <summary>
''' The MDI window of the example, with a menu of iMESMenuItem that opens the two screens.
''' </summary>
Public Class frmExampleMain
    Inherits Form

    Private ReadOnly mOnlineHelp As New clsKit.clsOnlineHelp

    ' The stand-in of the Windows keyboard (stubs/user32), mapped in MESSeries.exe.config.
    Private Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As IntPtr)
    Private Const KEYEVENTF_KEYUP As Integer = 2

    Public Sub New()
        Name = "frmExampleMain"
        Text = "Example"
        IsMdiContainer = True
        ClientSize = New Size(1024, 640)
        KeyPreview = True

        Dim mnuScreens As New iMESMenuItem("mnuScreens", "Screens")
        Dim mnuQuery As New iMESMenuItem("mnuPartQuery", "Part query")
        Dim mnuDef As New iMESMenuItem("mnuPartDefinition", "Part definition")
        AddHandler mnuQuery.Click, Sub() OpenScreen(New frmExampleQuery)
        AddHandler mnuDef.Click, Sub() OpenScreen(New frmExampleDef)
        mnuScreens.MenuItems.AddRange(New MenuItem() {mnuQuery, mnuDef})
        Menu = New MainMenu(New MenuItem() {mnuScreens})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        clsKit.setMDIBackColor(Me)
        clsKit.ExeChangeResource(Me, clsGlobalVariables.gLanguageMode)
        OpenScreen(New frmExampleQuery)
        OpenScreen(New frmExampleDef)
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    ' On Windows the keyboard hook sees F1 by itself; here the host hands it on (KeyPreview
    ' brings the keys of the MDI children here).
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.F1 Then keybd_event(Keys.F1, 0, 0, IntPtr.Zero)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.KeyCode = Keys.F1 Then keybd_event(Keys.F1, 0, KEYEVENTF_KEYUP, IntPtr.Zero)
    End Sub

    Private Sub OpenScreen(ByVal frm As Form)
        frm.MdiParent = Me
        clsKit.ExeChangeResource(frm, clsGlobalVariables.gLanguageMode)
        mOnlineHelp.AddEventToForm(frm)
        frm.Show()
    End Sub

End Class
