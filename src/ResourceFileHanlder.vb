' Loads .NET binary resource files into string dictionaries and serves looked-up text from a
' shared cache. For a language code, GetGlobalResourceDictionary finds the files in the resource
' folder named mesresource.<lang>.resources with an optional suffix. It ranks them by a version
' number taken from that suffix, reads the highest-ranked one with ReadResourceFile, and folds the
' rest in with MergeResourceDictionary, so entries already present are never overwritten. The
' result goes into shared state that GetGlobalResValue loads lazily on first use, while
' GetGlobalResourceDictionary_Once runs the same steps without touching that state. Each method
' rethrows any exception unchanged.
Imports System.IO
Imports System.Resources
Imports System.Windows.Forms

Public Class ResourceFileHanlder


    ''' <summary>
    ''' Enumerates every entry of the resource file at the given path and returns each key with its
    ''' value as a string. When TranslateValueTo_CHS is set, each value is passed through StrConv to
    ''' Simplified Chinese with locale ID 2052. Add throws on a repeated key, so keys must be
    ''' unique.
    ''' </summary>
    Public Shared Function ReadResourceFile(ResourceFilePath As String, _
                                            Optional TranslateValueTo_CHS As Boolean = False) As Dictionary(Of String, String)
        Dim mRes As New Dictionary(Of String, String)
        Try
            Dim rr As New ResourceReader(ResourceFilePath)
            Dim enumerator As IDictionaryEnumerator = rr.GetEnumerator()
            While enumerator.MoveNext()
                mRes.Add(CStr(enumerator.Key), CStr(IIf(TranslateValueTo_CHS, StrConv(enumerator.Value.ToString(), vbSimplifiedChinese, 2052), enumerator.Value)))
            End While

            rr.Close()
        Catch ex As Exception
            Throw
        End Try
        Return mRes
    End Function

    '=====================================================================================================
    Public Shared Function SortResourceDictionary(ByRef oSource As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim mResDic As New Dictionary(Of String, String)
        Try
            Dim mKeys As List(Of String)
            mKeys = oSource.Keys.ToList
            mKeys.Sort()
            For Each xKey As String In mKeys
                mResDic.Add(xKey, oSource(xKey))
            Next
        Catch ex As Exception
            Throw
        End Try
        Return mResDic
    End Function

    ''' <summary>
    ''' Copies into oSource, in place, each pair of oRefenence whose key oSource lacks, so existing
    ''' keys keep their values. It returns True when done, and any failure is rethrown, so False is
    ''' never returned.
    ''' </summary>
    Public Shared Function MergeResourceDictionary(ByRef oSource As Dictionary(Of String, String), _
                                                   ByRef oRefenence As Dictionary(Of String, String)) As Boolean
        Dim mFlag As Boolean = False
        Try
            For Each xPair As KeyValuePair(Of String, String) In oRefenence
                If Not oSource.ContainsKey(xPair.Key) Then
                    oSource.Add(xPair.Key, xPair.Value)
                End If
            Next
            mFlag = True
        Catch ex As Exception
            Throw
        End Try
        Return mFlag
    End Function
    ''' <summary>
    ''' Builds the merged dictionary for a language, using en when the code is null or empty, and
    ''' publishes it as the shared cache.
    ''' </summary>
    Public Shared Function GetGlobalResourceDictionary(ByVal pLanguageMode As String) As Dictionary(Of String, String)
        Dim mRes As New Dictionary(Of String, String)

        Dim mPath As String = ""
        Dim mResName As String = "mesresource"
        Try
            If Not String.IsNullOrEmpty(pLanguageMode) Then
                mResName &= "." & pLanguageMode
            Else
                mResName &= ".en"
            End If

            mPath = clsKit.GetResourcePath
            Dim DirInfo As New System.IO.DirectoryInfo(mPath)
            ' A missing folder returns an empty dictionary without setting the loaded flag, so
            ' GetGlobalResValue tries the load again on its next call.
            If Not DirInfo.Exists Then
                Return mRes
            End If

            Dim mFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(mPath, FileIO.SearchOption.SearchTopLevelOnly, mResName & ".resources*")
            Dim xloadfiles As String = ""
            Dim xloadfilesVersion As String = ""
            For Each mFileName As String In mFiles.OrderByDescending(Function(x) x)
                ' Mid is 1-based and GetFiles returns full paths, so the start skips the folder,
                ' one separator and the resource name, landing on the dot of .resources. Example:
                ' folder C:\res (6 chars), name mesresource.en (14) and file
                ' C:\res\mesresource.en.resources12 (33) give start 22 and length 12, so the
                ' result is .resources12.
                Dim mStartIndex As Integer = mPath.Length + 1 + mResName.Length + 1
                Dim mLength As Integer = mFileName.Length - (mPath.Length + 1 + mResName.Length)
                Dim xVersion As String = Mid(mFileName, mStartIndex, mLength)
                ' A file with no suffix gets version 0.5, so it ranks below any suffix that
                ' evaluates to 1 or more.
                If xVersion = ".resources" Then
                    xloadfiles &= "|" & mFileName
                    xloadfilesVersion &= "|" & "0.5"
                Else
                    ' Only the last two characters count. A leading 0 or S is dropped (05 becomes
                    ' 5, S3 becomes 3); otherwise both characters stay (12). A version part that
                    ' isn't numeric makes CDbl throw during the sort.
                    xVersion = Mid(xVersion, xVersion.Length - 1, 2)
                    Dim mVersion1 As String = Mid(xVersion, 1, 1)
                    Dim mVersion2 As String = Mid(xVersion, 2, 1)
                    xloadfiles &= "|" & mFileName
                    If mVersion1 = "0" Then
                        xloadfilesVersion &= "|" & mVersion2
                    ElseIf mVersion1.ToUpper = "S" Then
                        xloadfilesVersion &= "|" & mVersion2
                    Else
                        xloadfilesVersion &= "|" & xVersion
                    End If
                End If
            Next
            ' Dropping the leading separator lets Split yield exactly one entry per file, keeping
            ' the file and version lists index-aligned.
            If xloadfiles <> "" Then xloadfiles = Mid(xloadfiles, 2)
            If xloadfilesVersion <> "" Then xloadfilesVersion = Mid(xloadfilesVersion, 2)

            ' No file for the language gives no entries, and so an empty dictionary.
            Dim aFiles As String() = If(xloadfiles = "", New String() {}, Split(xloadfiles, "|"))
            Dim aVersion As String() = If(xloadfilesVersion = "", New String() {}, Split(xloadfilesVersion, "|"))

            'Order the files based on the value of the version number
            For x As Integer = 0 To aVersion.Length - 2
                For y As Integer = x + 1 To aVersion.Length - 1
                    ' Exchange sort into descending numeric version, swapping the matching file
                    ' path with each swap. For example, versions 0.5, 12, 5 become 12, 5, 0.5.
                    If CDbl(aVersion(x)) < CDbl(aVersion(y)) Then
                        Dim xVersion_Tmp As Double = CDbl(aVersion(x))
                        aVersion(x) = aVersion(y)
                        aVersion(y) = CStr(xVersion_Tmp)

                        Dim xFile_TMP As String = aFiles(x)
                        aFiles(x) = aFiles(y)
                        aFiles(y) = xFile_TMP
                    End If
                Next
            Next

            ' The first file that yields entries becomes the base, and each later, lower-versioned
            ' file only fills keys still missing. A key's value therefore comes from the highest
            ' version that defines it.
            For x As Integer = 0 To aVersion.Length - 1
                Dim mRes_Tmp As New Dictionary(Of String, String)
                If mRes.Count.Equals(0) Then
                    mRes = ReadResourceFile(aFiles(x))
                Else
                    mRes_Tmp = ReadResourceFile(aFiles(x))
                    MergeResourceDictionary(mRes, mRes_Tmp)
                End If
            Next
            ' Sets the shared flag and dictionary that GetGlobalResValue reads.
            gLoadResurceFileFlag = True
            gResourceDictionary = mRes
        Catch ex As Exception
            Throw
        End Try
        Return mRes
    End Function

    ''' <summary>
    ''' Returns the text for a key from the shared dictionary, loading it for gLanguageMode on first
    ''' use. A missing key, or a null or empty value, gives String.Empty.
    ''' </summary>
    Public Shared Function GetGlobalResValue(ByVal PairKey As String) As String
        Dim mResString As String = String.Empty
        Try
            If Not gLoadResurceFileFlag Then
                GetGlobalResourceDictionary(gLanguageMode)
            End If
            If gResourceDictionary.ContainsKey(PairKey) Then
                If Not String.IsNullOrEmpty(gResourceDictionary(PairKey)) Then
                    mResString = gResourceDictionary(PairKey)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        Return mResString
    End Function

    ''' <summary>
    ''' Runs the same search, ranking and merge as GetGlobalResourceDictionary, but only returns the
    ''' result and leaves the shared flag and dictionary as they are.
    ''' </summary>
    Public Shared Function GetGlobalResourceDictionary_Once(ByVal pLanguageMode As String) As Dictionary(Of String, String)
        Dim mRes As New Dictionary(Of String, String)
        Dim mPath As String = ""
        Dim mResName As String = "mesresource"
        Try
            If Not String.IsNullOrEmpty(pLanguageMode) Then
                mResName &= "." & pLanguageMode
            Else
                mResName &= ".en"
            End If

            mPath = clsKit.GetResourcePath
            Dim DirInfo As New System.IO.DirectoryInfo(mPath)
            If Not DirInfo.Exists Then
                Return mRes
            End If

            Dim mFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(mPath, FileIO.SearchOption.SearchTopLevelOnly, mResName & ".resources*")
            Dim xloadfiles As String = ""
            Dim xloadfilesVersion As String = ""
            For Each mFileName As String In mFiles.OrderByDescending(Function(x) x)
                Dim mStartIndex As Integer = mPath.Length + 1 + mResName.Length + 1
                Dim mLength As Integer = mFileName.Length - (mPath.Length + 1 + mResName.Length)
                Dim xVersion As String = Mid(mFileName, mStartIndex, mLength)
                If xVersion = ".resources" Then
                    xloadfiles &= "|" & mFileName
                    xloadfilesVersion &= "|" & "0.5"
                Else
                    xVersion = Mid(xVersion, xVersion.Length - 1, 2)
                    Dim mVersion1 As String = Mid(xVersion, 1, 1)
                    Dim mVersion2 As String = Mid(xVersion, 2, 1)
                    xloadfiles &= "|" & mFileName
                    If mVersion1 = "0" Then
                        xloadfilesVersion &= "|" & mVersion2
                    ElseIf mVersion1.ToUpper = "S" Then
                        xloadfilesVersion &= "|" & mVersion2
                    Else
                        xloadfilesVersion &= "|" & xVersion
                    End If
                End If
            Next
            If xloadfiles <> "" Then xloadfiles = Mid(xloadfiles, 2)
            If xloadfilesVersion <> "" Then xloadfilesVersion = Mid(xloadfilesVersion, 2)

            ' No file for the language gives no entries, and so an empty dictionary.
            Dim aFiles As String() = If(xloadfiles = "", New String() {}, Split(xloadfiles, "|"))
            Dim aVersion As String() = If(xloadfilesVersion = "", New String() {}, Split(xloadfilesVersion, "|"))

            'Order the files based on the value of the version number
            For x As Integer = 0 To aVersion.Length - 2
                For y As Integer = x + 1 To aVersion.Length - 1
                    If CDbl(aVersion(x)) < CDbl(aVersion(y)) Then
                        Dim xVersion_Tmp As Double = CDbl(aVersion(x))
                        aVersion(x) = aVersion(y)
                        aVersion(y) = CStr(xVersion_Tmp)

                        Dim xFile_TMP As String = aFiles(x)
                        aFiles(x) = aFiles(y)
                        aFiles(y) = xFile_TMP
                    End If
                Next
            Next

            ' As in the shared loader, the highest version that defines a key supplies its value.
            For x As Integer = 0 To aVersion.Length - 1
                Dim mRes_Tmp As New Dictionary(Of String, String)
                If mRes.Count.Equals(0) Then
                    mRes = ReadResourceFile(aFiles(x))
                Else
                    mRes_Tmp = ReadResourceFile(aFiles(x))
                    MergeResourceDictionary(mRes, mRes_Tmp)
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
        Return mRes

    End Function

End Class
