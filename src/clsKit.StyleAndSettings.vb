' Applies one visual style to a collection of Windows Forms and Infragistics controls, and
' supplies the configuration and network helpers the rest of the class uses. ChgStyle walks the
' controls once. For a form it also sets an icon from this kit assembly's embedded resources and
' appends a function key and a client version to the title. The function key comes from a
' privilege table that funLoadUserPriv fetches from a web service and caches in
' clsGlobalVariables.gSYSFunctionTable. LocalizeWebService rewrites service URLs with hosts held
' in clsGlobalVariables, reading the production host from MESSeries.exe.config on first use.
' GetAppSettings resolves a setting from an already loaded config document, a deployment-hosted
' config file, or the local application configuration, and two helpers pick a usable local IPv4
' address.
Imports System.Resources
Imports System.Configuration
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Lifetime
Imports Timer = System.Timers.Timer
Imports System.Security.Cryptography

Imports System.IO
Imports System.IO.Ports
Imports System.Data.SqlClient

Imports System.Threading
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl

Imports System.Data.OleDb
Imports System.Xml

Imports System.Net
Imports Infragistics.Win
Imports System.Deployment.Application
Imports COM_Kit.TagInformation

Partial Public Class clsKit

#Region "Change Control Style"

    ''' <summary>
    ''' Each control matches at most one branch of the type chain, and after that an Infragistics
    ''' control is checked for a tag style set. The outer Catch sits outside the For Each, so an
    ''' exception on one control stops styling for every control after it. The per-form block has
    ''' its own Catch, so a failure in the icon, title or privilege lookup leaves that form's colors
    ''' already set and moves on to the next control.
    ''' </summary>
    Private Shared Function ChgStyle(ByVal ColSaveControl As Collection, ByRef pCallingAssembly As [Assembly]) As String
        Dim objControl As Object
        Try
            For Each objControl In ColSaveControl
                If TypeOf objControl Is System.Windows.Forms.Form Then
                    ' A form whose transparency key is white would turn the white background set
                    ' below transparent, so the key is moved to the system control color first.
                    If TryCast(objControl, System.Windows.Forms.Form).TransparencyKey = System.Drawing.Color.White Then
                        CType(objControl, System.Windows.Forms.Form).TransparencyKey = System.Drawing.SystemColors.Control
                    End If

                    'Set the background to white by default. Because in the control, some of them do not belong to the white background
                    With TryCast(objControl, System.Windows.Forms.Form)
                        .BackColor = Color.White
                    End With

                    'Add Form Icon
                    Try
                        '-- by Dft_FuncID()
                        Dim mFuncCat As String = [Assembly].GetAssembly(objControl.GetType).GetName().Name.Substring(0, 2)
                        Dim mFuncFile As String = [Assembly].GetAssembly(objControl.GetType).ManifestModule.Name
                        ' The first two characters of the form's assembly name are the resource
                        ' key for the icon; for example, an assembly named "ABxyz" looks up
                        ' resource "AB". The module file name (mFuncFile) is kept to find the
                        ' form's row in the function table when the form has no PrivFunNo.
                        Dim Icon_Button As String = mFuncCat

                        Dim KitAssembly As [Assembly] = [Assembly].GetExecutingAssembly
                        ' Resources are read from this kit assembly, not from the form's assembly,
                        ' under "<kit name>.Resources.resources". When no object matches the key,
                        ' the icon is left unchanged. If the stream cannot be found, ResourceSet
                        ' throws, and the Catch below skips the title handling for this form.
                        Using stream As Stream = KitAssembly.GetManifestResourceStream(KitAssembly.GetName.Name & ".Resources.resources")
                            Using reader As New ResourceSet(stream)
                                If reader.GetObject(Icon_Button) IsNot Nothing Then
                                    CType(objControl, System.Windows.Forms.Form).Icon = CType(reader.GetObject(Icon_Button), Icon)
                                End If
                            End Using
                        End Using
                        KitAssembly = Nothing
                        '----End Dft_FuncID()

                        'Current PgmID
                        If clsGlobalVariables.gSYSFunctionTable Is Nothing Then
                            ' The table is loaded lazily and shared through clsGlobalVariables. If
                            ' the load fails it stays Nothing, so the next form styled tries
                            ' again, and until then the key and version suffixes are not added.
                            clsGlobalVariables.gSYSFunctionTable = funLoadUserPriv()
                        End If
                        If clsGlobalVariables.gSYSFunctionTable IsNot Nothing Then
                            Dim pFunNo As String = ""
                            Dim pType As Type = objControl.GetType()
                            ' The form's public PrivFunNo field is read by reflection and matched
                            ' against FunctionNo. When the field is absent, empty or the text
                            ' "Null", the row is matched by the module file name against
                            ' ExecutionFile instead. Single quotes are doubled so the value stays
                            ' a valid DataTable.Select string literal.
                            Dim pField As FieldInfo = pType.GetField("PrivFunNo")
                            If pField IsNot Nothing Then
                                pFunNo = CType(pField.GetValue(objControl), String)
                            End If
                            Dim dRows() As DataRow
                            If String.IsNullOrEmpty(pFunNo) OrElse pFunNo = "Null" Then
                                dRows = clsGlobalVariables.gSYSFunctionTable.Select("ExecutionFile = '" & mFuncFile.Replace("'", "''") & "'")
                            Else
                                dRows = clsGlobalVariables.gSYSFunctionTable.Select("FunctionNo = '" & pFunNo.Replace("'", "''") & "'")
                            End If
                            If dRows.Length > 0 Then
                                ' Only the first matching row is used, and an empty FunctionKey
                                ' adds nothing. The EndsWith test stops a second suffix when a
                                ' form is styled again; for example, title "Orders" with key "F12"
                                ' becomes "Orders (F12)" once and stays that way.
                                If Not dRows(0).Item("FunctionKey").ToString = "" Then
                                    'set current form tile
                                    If Not CType(objControl, System.Windows.Forms.Form).Text.EndsWith(" (" & dRows(0).Item("FunctionKey").ToString & ")") Then
                                        CType(objControl, System.Windows.Forms.Form).Text = CType(objControl, System.Windows.Forms.Form).Text & " (" & dRows(0).Item("FunctionKey").ToString & ")"
                                    End If
                                End If
                            End If

                            'Add client version
                            If CType(objControl, System.Windows.Forms.Form).Text.LastIndexOf("6.0.") = -1 Then
                                ' The version is appended only when "6.0." does not already occur
                                ' anywhere in the title, which keeps repeated calls from adding it
                                ' twice. It is appended only while the privilege table exists, and
                                ' after the function key.
                                CType(objControl, System.Windows.Forms.Form).Text =
                                    CType(objControl, System.Windows.Forms.Form).Text + " " + GetClientVersion([Assembly].GetAssembly(objControl.GetType))
                            End If

                        End If
                    Catch
                    End Try
                ElseIf TypeOf objControl Is System.Windows.Forms.Panel Then
                    ' Panels and group boxes whose background is exactly black keep it. Any other
                    ' background, including custom colors, is forced to white.
                    If TryCast(objControl, System.Windows.Forms.Panel).BackColor <> System.Drawing.Color.Black Then
                        CType(objControl, System.Windows.Forms.Panel).BackColor = System.Drawing.Color.White
                    End If
                ElseIf TypeOf objControl Is System.Windows.Forms.GroupBox Then
                    If TryCast(objControl, GroupBox).BackColor <> System.Drawing.Color.Black Then
                        CType(objControl, System.Windows.Forms.GroupBox).BackColor = System.Drawing.Color.White

                    End If
                    ' Docking is cleared for every GroupBox, whatever its color.
                    CType(objControl, GroupBox).Dock = DockStyle.None
                ElseIf TypeOf objControl Is System.Windows.Forms.Button Then
                    CType(objControl, Button).FlatStyle = FlatStyle.Flat
                    ' The name test is exact and case-sensitive, so a button named "BtnOK" gets
                    ' the neutral grey scheme rather than the blue accent scheme.
                    If CType(objControl, Button).Name = "btnConfirm" OrElse CType(objControl, Button).Name = "btnOK" OrElse CType(objControl, Button).Name = "btnExecute" Then
                        CType(objControl, Button).BackColor = Color.FromArgb(75, 141, 248)
                        CType(objControl, Button).ForeColor = Color.White
                        CType(objControl, Button).FlatAppearance.BorderColor = Color.FromArgb(47, 91, 183)
                        CType(objControl, Button).FlatAppearance.MouseOverBackColor = Color.FromArgb(60, 129, 239)
                        CType(objControl, Button).FlatAppearance.MouseDownBackColor = Color.FromArgb(75, 141, 248)
                    Else
                        CType(objControl, Button).BackColor = Color.FromArgb(249, 249, 249)
                        CType(objControl, Button).ForeColor = Color.FromArgb(40, 40, 40)
                        CType(objControl, Button).FlatAppearance.BorderColor = Color.FromArgb(133, 133, 133)
                        CType(objControl, Button).FlatAppearance.MouseOverBackColor = Color.FromArgb(226, 226, 226)
                        CType(objControl, Button).FlatAppearance.MouseDownBackColor = Color.FromArgb(0, 170, 222)
                    End If
                ElseIf TypeOf objControl Is Infragistics.Win.Misc.UltraButton Then
                    CType(objControl, Infragistics.Win.Misc.UltraButton).ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
                    CType(objControl, Infragistics.Win.Misc.UltraButton).UseOsThemes = Infragistics.Win.DefaultableBoolean.False
                    CType(objControl, Infragistics.Win.Misc.UltraButton).UseHotTracking = Infragistics.Win.DefaultableBoolean.True

                    ' The three confirm names get style set "btnConfirm". Names starting with
                    ' BTNGET or BTNPAGE, compared in upper case, get "btnGet". Any other
                    ' UltraButton keeps its existing style set. The tag check at the end of the
                    ' loop runs afterwards and can replace the value chosen here.
                    Select Case CType(objControl, Infragistics.Win.Misc.UltraButton).Name
                        Case "btnConfirm", "btnOK", "btnExecute"
                            CType(objControl, Infragistics.Win.Misc.UltraButton).StyleSetName = "btnConfirm"
                        Case Else
                            If CType(objControl, Infragistics.Win.Misc.UltraButton).Name.ToUpper.StartsWith("BTNGET") OrElse
                                CType(objControl, Infragistics.Win.Misc.UltraButton).Name.ToUpper.StartsWith("BTNPAGE") Then
                                CType(objControl, Infragistics.Win.Misc.UltraButton).StyleSetName = "btnGet"
                            End If
                    End Select

                ElseIf TypeOf objControl Is Infragistics.Win.Misc.UltraLabel Then
                    ' UltraLabels under 20 pixels high grow by 5. For example, 18 becomes 23 and
                    ' is then left alone, while 10 becomes 15 on one pass and 20 on the next.
                    ' Labels at 20 or more are never resized.
                    If CType(objControl, Infragistics.Win.Misc.UltraLabel).Height < 20 Then
                        CType(objControl, Infragistics.Win.Misc.UltraLabel).Height += 5
                    End If
                ElseIf TypeOf objControl Is System.Windows.Forms.Label Then
                    CType(objControl, Label).ForeColor = Color.FromArgb(40, 40, 40)
                ElseIf TypeOf objControl Is System.Windows.Forms.RadioButton Then
                    Dim mStatus As String = objControl.Name.ToString.ToUpper  'Pending,Active,Unused,Unfrozen
                    Select Case mStatus
                        Case "rdoUnfrozen".ToUpper, "rdoPending".ToUpper, "rdoActive".ToUpper, "rdoUnused".ToUpper
                    End Select

                    CType(objControl, RadioButton).ForeColor = Color.FromArgb(40, 40, 40)
                ElseIf TypeOf objControl Is CheckBox Then
                    CType(objControl, CheckBox).ForeColor = Color.FromArgb(40, 40, 40)
                ElseIf TypeOf objControl Is TabControl Then
                ElseIf TypeOf objControl Is TabPage Then
                    CType(objControl, TabPage).BackColor = Color.White
                    CType(objControl, TabPage).BorderStyle = BorderStyle.FixedSingle
                ElseIf TypeOf objControl Is TextBox Then
                    CType(objControl, TextBox).BorderStyle = BorderStyle.FixedSingle
                    ' The same remap applies to TextBox, RichTextBox and ComboBox: only a
                    ' background of exactly RGB(255,255,192) becomes RGB(255,238,168). Because the
                    ' new color no longer matches, running the pass again leaves it as it is.
                    If CType(objControl, TextBox).BackColor = Color.FromArgb(255, 255, 192) Then
                        CType(objControl, TextBox).BackColor = Color.FromArgb(255, 238, 168)
                    End If
                ElseIf TypeOf objControl Is System.Windows.Forms.RichTextBox Then
                    CType(objControl, System.Windows.Forms.RichTextBox).BorderStyle = BorderStyle.FixedSingle
                    If CType(objControl, System.Windows.Forms.RichTextBox).BackColor = Color.FromArgb(255, 255, 192) Then
                        CType(objControl, System.Windows.Forms.RichTextBox).BackColor = Color.FromArgb(255, 238, 168)
                    End If
                ElseIf TypeOf objControl Is ComboBox Then
                    If CType(objControl, ComboBox).BackColor = Color.FromArgb(255, 255, 192) Then
                        CType(objControl, ComboBox).BackColor = Color.FromArgb(255, 238, 168)
                    End If
                ElseIf TypeOf objControl Is Infragistics.Win.UltraWinGrid.UltraGrid Then
                    ' Header recoloring runs for every column in every band, whether or not the
                    ' grid uses app styling. Only headers whose background is exactly Color.Yellow
                    ' change.
                    For Each mdr As Infragistics.Win.UltraWinGrid.UltraGridBand In CType(objControl, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands
                        For Each mdc As Infragistics.Win.UltraWinGrid.UltraGridColumn In mdr.Columns()
                            If mdc.Header.Appearance.BackColor = Color.Yellow Then
                                mdc.Header.Appearance.BackColor = Color.FromArgb(219, 112, 219)
                            End If
                        Next
                    Next

                    ' The full layout below is applied only to grids with UseAppStyling off. A
                    ' grid whose top-level form is named frmCOMOnlineHelp is skipped with Continue
                    ' For, which also skips the tag StyleSetName check at the end of the loop body
                    ' for that grid.
                    If CType(objControl, Infragistics.Win.UltraWinGrid.UltraGrid).UseAppStyling = False Then
                        'for CommandManager
                        If funFindParentForm(objControl) = "frmCOMOnlineHelp" Then
                            Continue For
                        Else
                            CType(objControl, Infragistics.Win.UltraWinGrid.UltraGrid).Font = New Font("Segoe UI", 10)
                            With CType(objControl, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout
                                .Appearance.BackColor = Color.White
                                .CaptionAppearance.BackColor = Color.FromArgb(254, 221, 120)
                                .CaptionAppearance.ForeColor = Color.DarkBlue
                                .CaptionAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                                .CaptionAppearance.BackHatchStyle = Infragistics.Win.BackHatchStyle.None
                                .CaptionAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                                .BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None

                                .Override.HeaderAppearance.BackColor = Color.FromArgb(97, 153, 223)
                                .Override.HeaderAppearance.ForeColor = Color.White
                                .Override.HeaderAppearance.BorderColor = Color.FromArgb(77, 144, 254)
                                .Override.HeaderAppearance.BorderColor3DBase = Color.FromArgb(77, 144, 254)
                                .Override.HeaderAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                                .Override.HeaderAppearance.BackHatchStyle = Infragistics.Win.BackHatchStyle.None
                                .Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None

                                .Override.RowSelectorAppearance.BackColor = Color.White
                                .Override.RowSelectorAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                                .Override.RowSelectorAppearance.BackHatchStyle = Infragistics.Win.BackHatchStyle.None

                                .Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ExtendFirstColumn
                                .RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.None

                                .Override.CellAppearance.ForeColor = Color.FromArgb(75, 75, 75)
                                .Override.CellAppearance.BorderColor = Color.FromArgb(187, 187, 187)
                                .Override.RowAppearance.BorderColor = Color.FromArgb(187, 187, 187)
                            End With
                        End If
                    End If
                End If

                ' This runs after the type branches, so a non-Nothing StyleSetName in a
                ' clsControlTag Tag replaces any style set assigned above to the same control. A
                ' Tag of another type, or a tag with no style set, leaves the control as it is.
                If TypeOf objControl Is Infragistics.Win.UltraControlBase Then
                    If TryCast(CType(objControl, System.Windows.Forms.Control).Tag, clsControlTag) IsNot Nothing AndAlso Not TryCast(CType(objControl, System.Windows.Forms.Control).Tag, clsControlTag).StyleSetName Is Nothing Then
                        CType(objControl, Infragistics.Win.UltraControlBase).StyleSetName = TryCast(CType(objControl, System.Windows.Forms.Control).Tag, clsControlTag).StyleSetName
                    End If
                End If

            Next
        Catch ex As Exception
            '*** get rid of warnings
            Dim exTemp As Exception = ex
        End Try

    End Function

    ''' <summary>
    ''' Draws the sender as a group box, with text and border both in RGB(0,170,222). A sender that
    ''' is not a GroupBox becomes Nothing through TryCast, and DrawGroupBox then draws nothing.
    ''' </summary>
    Private Shared Sub GroupBoxPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawGroupBox(TryCast(sender, GroupBox), e.Graphics,
                         Color.FromArgb(0, 170, 222),
                        Color.FromArgb(0, 170, 222)
            )
    End Sub

    ''' <summary>
    ''' Clears the whole surface to the box background, draws the caption at the left padding
    ''' offset, then draws the frame as separate lines. The frame starts 7 pixels down so that its
    ''' top edge runs through the caption. For example, a 200x100 client area gives a frame
    ''' rectangle of (0,7,199,92), so the right and bottom edges fall on the last visible pixel.
    ''' </summary>
    Private Shared Sub DrawGroupBox(ByVal box As GroupBox, ByVal g As Graphics, ByVal textColor As Color, ByVal borderColor As Color)
        If Not box Is Nothing Then
            Dim txtBrush As Brush = New SolidBrush(textColor)
            Dim borderBrush As Brush = New SolidBrush(borderColor)
            Dim borderPen As Pen = New Pen(borderBrush)


            Dim drawFont As Font = box.Font
            Dim strSize As System.Drawing.SizeF = g.MeasureString(box.Text,
                               drawFont)
            Dim rect As New Rectangle(box.ClientRectangle.X,
                           box.ClientRectangle.Y + 7, box.ClientRectangle.Width - 1,
                           box.ClientRectangle.Height - 8)

            g.Clear(box.BackColor)

            ' Draw text
            g.DrawString(box.Text, drawFont, txtBrush, box.Padding.Left, 0)

            ' Drawing Lines 
            g.DrawLine(borderPen, rect.Location,
                   New Point(rect.X, rect.Y + rect.Height))
            g.DrawLine(borderPen, New Point(rect.X + rect.Width,
               rect.Y), New Point(rect.X + rect.Width, rect.Y +
               rect.Height))
            g.DrawLine(borderPen, New Point(rect.X, rect.Y +
               rect.Height), New Point(rect.X + rect.Width, rect.Y +
               rect.Height))
            ' The top edge is drawn in two pieces that leave a gap for the caption: from the left
            ' corner to Padding.Left, then from Padding.Left plus the measured text width to the
            ' right corner. For example, Padding.Left 3 and a text width of 40.6 (CInt gives 41)
            ' leave a gap from x=3 to x=44.
            g.DrawLine(borderPen, New Point(rect.X, rect.Y),
               New Point(rect.X + box.Padding.Left, rect.Y))
            g.DrawLine(borderPen, New Point(rect.X +
               box.Padding.Left + CInt(strSize.Width), rect.Y),
               New Point(rect.X + rect.Width, rect.Y))
            txtBrush.Dispose()
            borderPen.Dispose()
            borderBrush.Dispose()
        End If
    End Sub
#End Region

#Region "User Priv"
    ''' <summary>
    ''' Builds a request from an identity (computer name, user number, current time) and a userno
    ''' parameter, then calls wsUSR.LoadUserPriv. The DataTable is rebuilt from the schema and value
    ''' sections of the reply, and the name element chooses which table of the DataSet is returned.
    ''' If the service reports failure, or any exception occurs, a message box is shown and the
    ''' function returns Nothing, which ChgStyle treats as "not loaded yet".
    ''' </summary>
    Private Shared Function funLoadUserPriv() As DataTable
        Dim mds As New DataSet
        Dim xmlDoc As New System.Xml.XmlDocument()
        Try
            'Construct the XML Identity
            Dim subGroupXmlIdentity As String = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, Now())
            'Construct the XML parameter
            Dim subGroupXMLParameter1 As String = CombineXMLParameter("userno", "UserNo", "String", clsGlobalVariables.gUserNo, "")
            'Construct the XML request
            Dim subGroupXmlRequest As String = CombineXMLRequest(subGroupXmlIdentity, subGroupXMLParameter1)

            'Invoke subGroupXmlResult Web Service 
            Dim subGroupWebServiceResult As String
            subGroupWebServiceResult = InvokeSrv("wsUSR.LoadUserPriv", subGroupXmlRequest, False, defInteger, False)

            'Analyze the Web Service Result
            xmlDoc.LoadXml(subGroupWebServiceResult)

            Dim pTable As String
            Dim xmlString As String
            Dim xmlStringReader As StringReader

            If ChkExecutionSuccess(xmlDoc) = True Then
                pTable = xmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loaduserpriv").Item(0).SelectNodes("name").Item(0).InnerXml
                xmlString = xmlDoc.DocumentElement.GetElementsByTagName("loaduserpriv").Item(0).SelectNodes("schema").Item(0).InnerXml
                ' The schema is read before the data so the data is loaded against the declared
                ' columns. An empty schema section is skipped, and ReadXml then infers the
                ' structure from the data. An empty value section returns a table with no rows.
                If xmlString <> "" Then
                    xmlStringReader = New StringReader(xmlString)
                    mds.ReadXmlSchema(xmlStringReader)
                    xmlStringReader.Close()
                End If
                xmlString = xmlDoc.DocumentElement.GetElementsByTagName("loaduserpriv").Item(0).SelectNodes("value").Item(0).InnerXml
                If xmlString <> "" Then
                    xmlStringReader = New StringReader(xmlString)
                    mds.ReadXml(xmlStringReader)
                    xmlStringReader.Close()
                End If
                Return mds.Tables(pTable)
            Else
                MsgBox(GetExceptionSysMsg(xmlDoc) + vbCr + GetExceptionMesMsg(xmlDoc), vbExclamation)
            End If
        Catch ex As Exception
            MsgBox(ChgTranslateName_Msg("0000-200091", "[%Load%] [%user%] [%priviledge%] [%fail%], " + ex.Message), vbExclamation)
        Finally
            xmlDoc = Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Follows Parent links up to the top-level control and returns its Name if that control is a
    ''' Form, otherwise "". For example, a grid inside a panel on form "frmX" returns "frmX". A
    ''' control not yet placed on a form returns "", unless the control is itself a form.
    ''' </summary>
    Private Shared Function funFindParentForm(ByVal ctrl As Control) As String
        If ctrl.Parent IsNot Nothing Then
            Return funFindParentForm(ctrl.Parent)
        ElseIf TypeOf ctrl Is Form Then
            Return ctrl.Name
        Else
            Return ""
        End If
    End Function

#Region "Webservice Config"
    ''' <summary>
    ''' When gMESWebServiceHost is empty, MESSeries.exe.config in the startup folder is loaded. The
    ''' MesWebServiceHost attribute of the first Environment/Production element is then cached, and
    ''' this happens even when Customize is true. The URL is then split on "/", and the number of
    ''' parts decides how it is rebuilt with the configured host.
    ''' </summary>
    Public Shared Function LocalizeWebService(ByVal wsUrl As String, Optional ByVal Customize As Boolean = False) As String

        Dim xmlDoc As New System.Xml.XmlDocument
        If IsNothing(clsGlobalVariables.gMESWebServiceHost) = True OrElse clsGlobalVariables.gMESWebServiceHost = "" Then
            Dim WsConfig As String = Application.StartupPath
            Dim curpath As String = Path.Combine(WsConfig & "\MESSeries.exe.config")
            xmlDoc.Load(curpath)
            clsGlobalVariables.gMESWebServiceHost = CType(xmlDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), XmlElement).GetAttribute("MesWebServiceHost")
        End If
        xmlDoc = Nothing

        ' A URL made of scheme, host, folder and file splits into five parts: "http:", "", host,
        ' folder, file. The default path rebuilds it as scheme//newhost/file, so both the old host
        ' and the folder segment are dropped. URLs of any other length, or an empty host, come
        ' back unchanged, and the https swap happens only when a rewrite occurred.
        Dim myUrlArray As String() = wsUrl.Split("/")
        If Customize Then
            If Trim(clsGlobalVariables.gCUSWebServiceHost) <> "" Then
                If myUrlArray.Length = 6 Then
                    wsUrl = myUrlArray(0).ToString & "/" & myUrlArray(1).ToString & "/" & clsGlobalVariables.gCUSWebServiceHost & "/" & myUrlArray(4).ToString & "/" & myUrlArray(5).ToString
                ElseIf myUrlArray.Length = 5 Then
                    wsUrl = "http://" & clsGlobalVariables.gCUSWebServiceHost & "/" & myUrlArray((myUrlArray.Length) - 1).ToString
                End If


                If clsGlobalVariables.gEnableSSL Then
                    wsUrl = wsUrl.Replace("http://", "https://")
                End If
            End If
        Else
            If Trim(clsGlobalVariables.gMESWebServiceHost) <> "" Then
                If myUrlArray.Length = 5 Then
                    wsUrl = myUrlArray(0).ToString & "/" & myUrlArray(1).ToString & "/" & clsGlobalVariables.gMESWebServiceHost & "/" & myUrlArray(4).ToString
                    If clsGlobalVariables.gEnableSSL Then
                        wsUrl = wsUrl.Replace("http://", "https://")
                    End If
                End If
            End If
        End If

        Return wsUrl
    End Function
#End Region

#Region "GetAppSettings"
    'Get appSettings from Config file 
    Public Shared Function GetAppSettings(ByVal key As String, Optional ByVal section As String = "") As String
        ' Three sources are tried, in this order of precedence: an already loaded config
        ' XmlDocument, a config file next to a network deployment, or the local application
        ' configuration. The result is "" when the key is missing in the XML sources. The local
        ' configuration branch can return Nothing instead, except where the mode section fallback
        ' turns an empty result into "".
        Dim strValue As String = String.Empty
        Try
            ' A loaded document counts only when its BaseURI is non-empty. An attribute named
            ' after the key on Environment/<gSettingMode> wins over appSettings/add[@key]. A
            ' missing key in both places gives "".
            If clsGlobalVariables.gConfigFile IsNot Nothing AndAlso clsGlobalVariables.gConfigFile.BaseURI <> "" Then
                ' If gSettingMode names a node not under Environment, appSettings is read
                ' instead. Keys are placed into XPath unescaped, so a key must not contain a
                ' single quote.
                If Not IsNothing(clsGlobalVariables.gConfigFile.GetElementsByTagName("//Environment")) AndAlso clsGlobalVariables.gSettingMode <> "" AndAlso (Not IsNothing(clsGlobalVariables.gConfigFile.SelectSingleNode("//Environment/" & clsGlobalVariables.gSettingMode)?.Attributes(key))) Then
                    strValue = clsGlobalVariables.gConfigFile.SelectSingleNode("//Environment/" & clsGlobalVariables.gSettingMode).Attributes(key).Value.ToString
                Else
                    If IsNothing(clsGlobalVariables.gConfigFile.SelectSingleNode("//appSettings/add[@key='" & key & "']")) Then
                        strValue = ""
                    Else
                        strValue = clsGlobalVariables.gConfigFile.SelectSingleNode("//appSettings/add[@key='" & key & "']").Attributes("value").Value.ToString()
                    End If
                End If
            Else
                'Clickonce Generate Exe 
                If ApplicationDeployment.IsNetworkDeployed() Then
                    ' The config location is worked out once and cached in gConfigFileFullName. It
                    ' takes the activation URI (or the update location when there is none), strips
                    ' any query string, removes "/ClickOnce/MESSeries.application" and appends
                    ' "/MESSeries.exe.config". For example,
                    ' ".../root/ClickOnce/MESSeries.application?u=1" becomes
                    ' ".../root/MESSeries.exe.config".
                    If clsGlobalVariables.gConfigFileFullName = String.Empty Then
                        Dim uriActive As Uri = IIf(ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, ApplicationDeployment.CurrentDeployment.UpdateLocation, ApplicationDeployment.CurrentDeployment.ActivationUri)
                        Dim uripath As String = uriActive.ToString()
                        If (uripath.IndexOf("?") <> -1) Then
                            uripath = uripath.Substring(0, uripath.IndexOf("?"))
                        End If
                        clsGlobalVariables.gConfigFileFullName = uripath.Replace("/ClickOnce/MESSeries.application", "") & "/MESSeries.exe.config"
                    End If
                    ' Only the file name is cached, so the config file is loaded and parsed again
                    ' on every call in this branch.
                    Dim objBaseClientReleasePath As New XmlDocument()
                    objBaseClientReleasePath.Load(clsGlobalVariables.gConfigFileFullName)

                    ' Here the mode node is searched anywhere in the file, not only under
                    ' Environment. No mode, or no such node, falls back to appSettings.
                    If clsGlobalVariables.gSettingMode = "" OrElse IsNothing(objBaseClientReleasePath.SelectSingleNode("//" & clsGlobalVariables.gSettingMode)?.Attributes(key)) Then
                        If IsNothing(objBaseClientReleasePath.SelectSingleNode("//appSettings/add[@key='" & key & "']")) Then
                            strValue = ""
                        Else
                            strValue = objBaseClientReleasePath.SelectSingleNode("//appSettings/add[@key='" & key & "']").Attributes("value").Value.ToString()
                        End If
                    Else
                        strValue = objBaseClientReleasePath.SelectSingleNode("//" & clsGlobalVariables.gSettingMode).Attributes(key).Value.ToString
                    End If
                Else
                    ' A named section must come back as a Hashtable; otherwise CType throws and
                    ' the exception reaches the caller. With a setting mode, that mode's section
                    ' is tried first, and appSettings is used when the key there is missing or
                    ' empty. A mode with no such section goes straight to appSettings.
                    If Not section = "" Then
                        'handel values added by customization
                        strValue = CType(System.Configuration.ConfigurationSettings.GetConfig(section), Hashtable)(key)
                    Else
                        If clsGlobalVariables.gSettingMode = Nothing OrElse clsGlobalVariables.gSettingMode = String.Empty OrElse clsGlobalVariables.gSettingMode.Length = 0 Then
                            strValue = System.Configuration.ConfigurationSettings.AppSettings(key)
                        Else
                            Dim objAppSettings As Hashtable = CType(System.Configuration.ConfigurationSettings.GetConfig(clsGlobalVariables.gSettingMode), Hashtable)
                            If Not objAppSettings Is Nothing Then
                                strValue = objAppSettings(key)
                                If strValue = "" Then
                                    strValue = System.Configuration.ConfigurationSettings.AppSettings(key)
                                    If String.IsNullOrEmpty(strValue) Then
                                        strValue = ""
                                    End If
                                End If
                            Else
                                strValue = System.Configuration.ConfigurationSettings.AppSettings(key)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are not handled here; every failure, such as an unreachable deployment
            ' config, reaches the caller.
            Throw ex
        End Try
        Return strValue
    End Function
#End Region

#Region "Get IP"
    ''' <summary>
    ''' Resolves the name through DNS and returns the first IPv4 address, in DNS order, that is
    ''' neither loopback nor in 169.254. It returns "" when no address qualifies, and resolution
    ''' failures propagate to the caller.
    ''' </summary>
    Public Function funGetIPAddress(ByVal MachineName As String) As String
        Dim ip As String = ""
        Try
            Dim ips As System.Net.IPAddress() = Dns.GetHostAddresses(MachineName)
            For Each i As IPAddress In ips
                If (i.AddressFamily = Sockets.AddressFamily.InterNetwork) AndAlso Not (IPAddress.IsLoopback(i)) AndAlso Not i.ToString().Substring(0, 7) = "169.254" Then
                    ip = i.ToString()
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return ip
    End Function

    ''' <summary>
    ''' Walks the local interfaces in the order the system lists them and returns the first unicast
    ''' address that is not loopback, not IPv6 and not in 169.254. No DNS lookup is involved, and
    ''' interfaces are not filtered by their operational status. It returns "" when nothing
    ''' qualifies.
    ''' </summary>
    Public Shared Function funGetFirstIPAddress() As String
        Dim addr As String = ""
        Try
            Dim n() As Net.NetworkInformation.NetworkInterface = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            For i = 0 To n.Length - 1
                Dim a As Net.NetworkInformation.IPAddressInformation
                For Each a In n(i).GetIPProperties.UnicastAddresses
                    If Not Net.IPAddress.IsLoopback(a.Address) AndAlso Not a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetworkV6 AndAlso Not a.Address.ToString().StartsWith("169.254") Then
                        addr = a.Address.ToString()
                        ' Exit For leaves only the address loop, so the addr check below is what
                        ' stops the scan over the remaining interfaces.
                        Exit For
                    End If
                Next
                If addr <> "" Then Exit For
            Next
            'return the first valid
        Catch ex As Exception
            Throw ex
        End Try
        Return addr
    End Function
#End Region


End Class
