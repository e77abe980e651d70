' Supports online help on grids and packs and unpacks zip packages. The grid members work on an
' iMESUltraGrid control whose Tag is a string: one reports whether the bound DataView, DataTable
' or first DataSet table has that column and at least one row, and another hands back the bound
' data as a DataTable. A third decides from a column's Hidden flag and tag objects whether online
' help applies. KeyboardInfo reads a key's pressed and toggled state through the Win32 GetKeyState
' call into an immutable KeyStateInfo. ZipPachage builds and extracts System.IO.Packaging
' archives; its public methods return False on bad input or failure and show any exception in a
' dialog rather than throwing.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Forms
Imports Infragistics
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class clsKit

    Partial Public Class clsOnlineHelp

#Region "UltraGridRow Value"
        ''' <summary>
        ''' 檢查是否是UseUltraGridRowValueOnlineHelp secen
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function funUseUltraGridRowValueOnlineHelp(obj As Object, ByRef columnName As String) As Boolean
            Dim uGrid As iMESUltraGrid.iMESUltraGridControl
            Try
                If TypeOf obj Is iMESUltraGrid.iMESUltraGridControl Then
                    uGrid = obj

                    ' The Tag string is written to the ByRef columnName before any data check, so
                    ' the caller receives it even when the function later returns False.
                    If TypeOf uGrid.Tag Is String Then
                        columnName = uGrid.Tag
                    Else
                        ' A non-string Tag leaves the function with its default False result.
                        Exit Function
                    End If

                    If TypeOf uGrid.iMESUltraGrid.DataSource Is DataView Then
                        Dim dv As DataView = uGrid.iMESUltraGrid.DataSource
                        If dv.Table.Columns.Contains(columnName) Then
                            ' The loop body returns on the first row, so this branch is True only
                            ' when the view exposes at least one row; an empty or fully filtered
                            ' view falls through to False.
                            For Each drv As DataRowView In dv
                                Return True
                            Next
                        End If
                    ElseIf TypeOf uGrid.iMESUltraGrid.DataSource Is DataTable Then
                        Dim dt As DataTable = uGrid.iMESUltraGrid.DataSource
                        If dt.Columns.Contains(columnName) AndAlso dt.Rows.Count > 0 Then
                            Return True
                        End If
                    ElseIf TypeOf uGrid.iMESUltraGrid.DataSource Is DataSet Then
                        Dim ds As DataSet = uGrid.iMESUltraGrid.DataSource
                        ' Only the first table of the DataSet is examined; the Count check keeps
                        ' the index from failing on a DataSet with no tables.
                        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Columns.Contains(columnName) AndAlso ds.Tables(0).Rows.Count > 0 Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Exceptions go back to the caller unchanged.
                Throw
            End Try
            ' Reached when obj is not the grid control, or the data source is none of the three
            ' types, lacks the column or has no rows.
            Return False
        End Function
        ''' <summary>
        ''' 檢查是否是UseUltraGridRowValueOnlineHelp secen
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <param name="dt"></param>
        ''' <remarks></remarks>
        Private Shared Sub funUseUltraGridRowValueOnlineHelp_GetDataSource(obj As Object, ByRef dt As DataTable)
            Try
                If TypeOf obj Is iMESUltraGrid.iMESUltraGridControl Then
                    Dim uGrid As iMESUltraGrid.iMESUltraGridControl = obj

                    ' The Tag text is not matched against any column here; it only has to be a
                    ' String.
                    If TypeOf uGrid.Tag Is String Then
                        If TypeOf uGrid.iMESUltraGrid.DataSource Is DataView Then
                            Dim dv As DataView = uGrid.iMESUltraGrid.DataSource
                            ' ToTable builds a new DataTable holding only the rows the view
                            ' currently exposes, so edits to it do not reach the bound data.
                            dt = dv.ToTable
                        ElseIf TypeOf uGrid.iMESUltraGrid.DataSource Is DataTable Then
                            ' The bound table itself is handed back, not a copy. When no branch
                            ' matches, dt keeps whatever the caller passed in.
                            dt = uGrid.iMESUltraGrid.DataSource
                        ElseIf TypeOf uGrid.iMESUltraGrid.DataSource Is DataSet Then
                            Dim ds As DataSet = uGrid.iMESUltraGrid.DataSource
                            dt = ds.Tables(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try
        End Sub


#Region "檢查Column是否要使用OnlineHelp"
        ''' <summary>
        ''' 檢查Column是否要使用OnlineHelp
        ''' </summary>
        ''' <param name="column"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function funChkGridColumnUseOnlineHelp(column As UltraGridColumn) As Boolean
            ' Help starts enabled and is turned off for a hidden column.
            Dim nonHide As Boolean = True
            If column.Hidden Then
                nonHide = False
            End If
            ' Either tag type, when present, overrides the Hidden result. For example, a hidden
            ' column whose clsGridColumnTag has UseOnlineHelp True yields True, and a visible one
            ' tagged False yields False.
            Dim tag1 As COM_Kit.TagInformation.clsGridColumnTag = TryCast(column.Tag, COM_Kit.TagInformation.clsGridColumnTag)
            If IsNothing(tag1) = False Then
                nonHide = tag1.UseOnlineHelp
            End If
            ' Checked after tag1, so if both casts succeed this tag's value wins.
            Dim tag2 As COM_Kit.TagInformation.clsControlTag = TryCast(column.Tag, COM_Kit.TagInformation.clsControlTag)
            If IsNothing(tag2) = False Then
                nonHide = tag2.UseOnlineHelp
            End If

            Return nonHide
        End Function
#End Region
#End Region

        Public Class KeyboardInfo
            ''' <summary>
            ''' Win32 GetKeyState returns a 16-bit value whose high-order bit marks the key as down
            ''' and whose low-order bit marks it as toggled, as with Caps Lock.
            ''' </summary>
            <DllImport("user32", EntryPoint:="GetKeyState")>
            Private Shared Function GetKeyState(ByVal vKey As Integer) As Short
            End Function

            ''' <summary>
            ''' The private constructor leaves only the shared members usable.
            ''' </summary>
            Private Sub New()
            End Sub

            Public Shared Function GetKeyState(ByVal key As Keys) As KeyStateInfo
                Dim vkey As Integer = CInt(key)
                ' Keys.Alt is a modifier flag, not a virtual-key code, so it is swapped for
                ' Keys.Menu, the Alt virtual key that GetKeyState expects. Every other Keys value
                ' is passed through unchanged.
                If key = Keys.Alt Then vkey = Keys.Menu
                Dim keyState As Short = GetKeyState(vkey)
                ' The Short is widened to Integer with sign extension, so a down key (high bit
                ' set) arrives as a negative number; for example, &H8001 becomes -32767.
                Dim lowWord As Integer = Low(keyState)
                Dim highWord As Integer = High(keyState)
                ' The low bit alone tells the toggle; the pressed bit is set in the same word.
                Dim toggled As Boolean = ((lowWord And 1) = 1)
                ' High returns 1 exactly when the widened value is negative. So -32767 gives
                ' pressed True and, through Low (&H8001 And 1), toggled True, while 1 gives
                ' toggled True and pressed False.
                Dim pressed As Boolean = (highWord = 1)
                Dim state As KeyStateInfo = New KeyStateInfo(key, pressed, toggled)
                Return state
            End Function

            ''' <summary>
            ''' A non-negative value from a Short has nothing above bit 15, so the shift yields 0. A
            ''' negative one is sign-extended, so the shift yields -1 and the And 1 reduces it to 1.
            ''' </summary>
            Private Shared Function High(ByVal keyState As Integer) As Integer
                If keyState > 0 Then
                    Return keyState >> 16
                Else
                    Return (keyState >> 16) And 1
                End If
            End Function

            ''' <summary>
            ''' Masking to 16 bits restores the Short's original bit pattern, dropping the sign
            ''' extension.
            ''' </summary>
            Private Shared Function Low(ByVal keyState As Integer) As Integer
                Return keyState And &HFFFF
            End Function
        End Class

        ''' <summary>
        ''' An immutable snapshot of one key's state; its fields are set only by the constructor.
        ''' </summary>
        Public Structure KeyStateInfo
            Private m_Key As Keys
            Private m_IsPressed As Boolean
            Private m_IsToggled As Boolean

            Public Sub New(ByVal key As Keys, ByVal ispressed As Boolean, ByVal istoggled As Boolean)
                m_Key = key
                m_IsPressed = ispressed
                m_IsToggled = istoggled
            End Sub

            ''' <summary>
            ''' A new value for no key, neither pressed nor toggled, is built on every access.
            ''' </summary>
            Public Shared ReadOnly Property [Default]() As KeyStateInfo
                Get
                    Dim state As KeyStateInfo = New KeyStateInfo(Keys.None, False, False)
                    Return state
                End Get
            End Property

            Public ReadOnly Property Key() As Keys
                Get
                    Return m_Key
                End Get
            End Property

            Public ReadOnly Property IsPressed() As Boolean
                Get
                    Return m_IsPressed
                End Get
            End Property

            Public ReadOnly Property IsToggled() As Boolean
                Get
                    Return m_IsToggled
                End Get
            End Property
        End Structure

        ''' <summary>
        ''' Has the shape of a Win32 hook callback: a hook code plus two pointer-sized message
        ''' arguments, returning an Integer.
        ''' </summary>
        Public Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    End Class

    ''' <summary>
    ''' Each public method sets its result to True only after the package's Using block has closed
    ''' it without an exception.
    ''' </summary>
    Public Class ZipPachage
        ''' <summary>
        ''' 將資料夾包成壓縮檔
        ''' </summary>
        ''' <param name="strFolderName"></param>
        ''' <param name="strCompressedFileName"></param>
        ''' <param name="blnOverride"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function PackageFolder(ByVal strFolderName As String, ByVal strCompressedFileName As String, ByVal blnOverride As Boolean) As Boolean
            ' A trailing backslash is removed so the folder string matches the directory names
            ' from Path.GetDirectoryName, which carry none.
            If strFolderName.EndsWith("\") Then
                strFolderName = strFolderName.Remove(strFolderName.Length - 1)
            End If

            Dim blnResult As Boolean = False

            If Not Directory.Exists(strFolderName) Then
                Return blnResult
            End If

            ' Both early exits return False with no dialog and nothing written.
            If Not blnOverride AndAlso File.Exists(strCompressedFileName) Then
                Return blnResult
            End If

            Try

                ' FileMode.Create replaces any existing archive entirely, so with override on its
                ' earlier contents are lost.
                Using pkg As Package = Package.Open(strCompressedFileName, FileMode.Create)
                    ' Every file in every subfolder is included; empty subfolders add no part.
                    Dim files As IEnumerable(Of String) = Directory.EnumerateFiles(strFolderName, "*", SearchOption.AllDirectories)
                    For Each f As String In files
                        ' Stripping the folder path leaves the sub-path of the file; for example,
                        ' folder C:\Data and file C:\Data\a.txt give an empty string plus "/" plus
                        ' "a.txt", that is "/a.txt".
                        Dim relativePath As String = Path.GetDirectoryName(f).Replace(strFolderName, String.Empty) + "/" + Path.GetFileName(f)
                        Dim uri As Uri = PackUriHelper.CreatePartUri(New Uri(relativePath, UriKind.Relative))
                        ' Each file becomes its own part with maximum compression.
                        Dim part As PackagePart = pkg.CreatePart(uri, "", CompressionOption.Maximum)

                        Using inputFile As FileStream = New FileStream(f, FileMode.Open, FileAccess.Read)
                            inputFile.CopyTo(part.GetStream())
                        End Using
                    Next

                End Using
                blnResult = True

            Catch ex As Exception
                ' Any failure is shown to the user instead of thrown, and the result stays False.
                iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            End Try

            Return blnResult
        End Function

        ''' <summary>
        ''' 將檔案打包成壓縮檔
        ''' </summary>
        ''' <param name="strFileName"></param>
        ''' <param name="strCompressedFileName"></param>
        ''' <param name="blnOverride"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function PackageFile(ByVal strFileName As String, ByVal strCompressedFileName As String, ByVal blnOverride As Boolean) As Boolean
            Dim blnResult As Boolean = False

            If Not File.Exists(strFileName) Then
                Return blnResult
            End If

            If Not blnOverride AndAlso File.Exists(strCompressedFileName) Then
                Return blnResult
            End If

            Try

                ' Only the file name is kept, so C:\x\report.txt becomes the part /report.txt.
                Dim relativePath As String = Path.GetFileName(strFileName)
                Dim uri As Uri = PackUriHelper.CreatePartUri(New Uri(relativePath, UriKind.Relative))
                ' OpenOrCreate adds to an existing package instead of replacing it, so repeated
                ' calls with override on collect several files in one archive.
                Using pkg As Package = Package.Open(strCompressedFileName, FileMode.OpenOrCreate)

                    ' CreatePart throws when the part already exists, so a part of the same name
                    ' is deleted first and the new contents take its place.
                    If pkg.PartExists(uri) Then pkg.DeletePart(uri)

                    Dim part As PackagePart = pkg.CreatePart(uri, "", CompressionOption.Maximum)

                    Using inputFile As FileStream = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
                        inputFile.CopyTo(part.GetStream())
                    End Using

                End Using
                blnResult = True

            Catch ex As Exception
                iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            End Try

            Return blnResult
        End Function

        ''' <summary>
        ''' 將壓縮檔解壓
        ''' </summary>
        ''' <param name="strFolderName"></param>
        ''' <param name="strCompressedFileName"></param>
        ''' <param name="blnOverride"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function UnCompressFile(ByVal strFolderName As String, ByVal strCompressedFileName As String, ByVal blnOverride As Boolean) As Boolean
            Dim blnResult As Boolean = False

            Try

                ' A missing archive returns False silently, before any dialog could be shown.
                If Not File.Exists(strCompressedFileName) Then
                    Return blnResult
                End If

                Dim dir As DirectoryInfo = New DirectoryInfo(strFolderName)
                If Not dir.Exists() Then
                    ' Create also makes any missing parent folders.
                    dir.Create()
                End If

                ' The archive is opened read-only, so extraction never modifies it.
                Using pkg As Package = Package.Open(strCompressedFileName, FileMode.Open, FileAccess.Read)
                    For Each part As PackagePart In pkg.GetParts()
                        ' ExtractPart throws on failure, so the first failing part ends the loop,
                        ' and files already extracted stay on disk.
                        ExtractPart(part, strFolderName, blnOverride)
                    Next
                End Using

                blnResult = True

            Catch ex As Exception
                iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            End Try

            Return blnResult
        End Function

        Shared Private Sub ExtractPart(ByVal pkgPart As PackagePart, ByVal strTargetDirectory As String, ByVal blnOverride As Boolean)
            ' The part URI starts with "/" and is appended directly; for example, C:\Out and
            ' /sub/a.txt give C:\Out/sub/a.txt, which the path APIs accept with mixed separators.
            Dim strFile As String = strTargetDirectory & pkgPart.Uri.ToString()
            '檢查目錄是否存在,
            '若不存在則直接新建
            If Not Directory.Exists(Path.GetDirectoryName(strFile)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(strFile))
            End If

            ' An existing file is left untouched when override is off, though its directory may
            ' already have been created above.
            If Not blnOverride AndAlso File.Exists(strFile) Then Exit Sub
            ' FileMode.Create truncates an existing file when override allows writing over it.
            Using outputFile As FileStream = New FileStream(strFile, FileMode.Create)
                pkgPart.GetStream().CopyTo(outputFile)
            End Using
        End Sub
    End Class

End Class
