'----------------------------------------------------------------------------------------------------*/
'   ファイル・フォルダ処理
'----------------------------------------------------------------------------------------------------*/
Module basFile

    'ファイル情報
    Public Structure pinfFile
        ''' <summary>
        ''' Length in bytes as set by pGetFileInfo; it stays 0 when the file could not be read.
        ''' </summary>
        Public Size As Long                         'サイズ (バイト)
        ''' <summary>
        ''' Creation time, in local time or UTC depending on the caller's flag.
        ''' </summary>
        Public DateCreate As DateTime               '作成日時
    End Structure

    '-------------------------------------------------------------------------------
    '   ファイル情報の取得
    '   Args    :   strPathFile     (R  )   ファイル
    '           :   bolReserve      (R  )   予約 (呼び出し元はすべて False)
    '           :   bolLocalTime    (R  )   True    : 日時はローカル時刻  False : UTC
    '-------------------------------------------------------------------------------
    Public Function pGetFileInfo(ByVal strPathFile As String,
                                 ByVal bolReserve As Boolean,
                                 ByVal bolLocalTime As Boolean) As pinfFile
        Dim objInfo As FileInfo = Nothing

        ' Starts from the default structure, and the Catch below swallows every exception, so a
        ' missing or unreadable file yields Size 0 and the default DateCreate.
        pGetFileInfo = Nothing
        Try
            objInfo = New FileInfo(strPathFile)
            pGetFileInfo.Size = objInfo.Length
            ' True reports the creation time in the machine's local zone, False reports it in UTC.
            If bolLocalTime = True Then
                pGetFileInfo.DateCreate = objInfo.CreationTime
            Else
                pGetFileInfo.DateCreate = objInfo.CreationTimeUtc
            End If
        Catch ex As Exception
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '   フォルダの存在チェック
    '-------------------------------------------------------------------------------
    Public Function pChk_Folder(ByVal strFolder As String) As basComm.eRetCode
        ' Starts as failed and becomes ok only when Directory.Exists is True, so a null, empty or
        ' inaccessible path also returns failed.
        pChk_Folder = basComm.eRetCode.failed
        If Directory.Exists(strFolder) = True Then
            pChk_Folder = basComm.eRetCode.ok
        End If
    End Function

    '-------------------------------------------------------------------------------
    '   ファイルの存在チェック
    '-------------------------------------------------------------------------------
    Public Function pChk_File(ByVal strPathFile As String) As basComm.eRetCode
        ' Follows the same pattern as pChk_Folder with File.Exists; a path that names a folder
        ' returns failed, because File.Exists is False for directories.
        pChk_File = basComm.eRetCode.failed
        If File.Exists(strPathFile) = True Then
            pChk_File = basComm.eRetCode.ok
        End If
    End Function

    '-------------------------------------------------------------------------------
    '   フォルダとファイル名の結合
    '-------------------------------------------------------------------------------
    Public Function pAdd_PathFileNet(ByVal strFolder As String, ByVal strFile As String) As String
        ' Path.Combine inserts a separator only when one is needed, so "/data" and "a.txt" give
        ' "/data/a.txt" on Unix, and an absolute second argument replaces the folder entirely.
        pAdd_PathFileNet = Path.Combine(strFolder, strFile)
    End Function

    Public Function pAdd_PathFile(ByVal strFolder As String, ByVal strFile As String) As String
        ' Delegates to pAdd_PathFileNet, so both names give identical results.
        pAdd_PathFile = pAdd_PathFileNet(strFolder, strFile)
    End Function

    '-------------------------------------------------------------------------------
    '   アプリケーションのフォルダ
    '-------------------------------------------------------------------------------
    Public Function pGetAppPath() As String
        ' Folder of the executing assembly's file, the folder that holds the running program; the
        ' tests expect Setting and Log beneath it.
        pGetAppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    '-------------------------------------------------------------------------------
    '   アプリケーションのファイル名
    '-------------------------------------------------------------------------------
    Public Function pGetAppExeName() As String
        pGetAppExeName = Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    '-------------------------------------------------------------------------------
    '   フォルダがなければ作成
    '-------------------------------------------------------------------------------
    Public Sub pCreateFolder(ByVal strFolder As String)
        ' Returning early when the folder exists makes repeated calls do nothing; CreateDirectory
        ' also creates any missing parent folders.
        If Directory.Exists(strFolder) = True Then
            Exit Sub
        End If
        Call Directory.CreateDirectory(strFolder)
    End Sub

    '-------------------------------------------------------------------------------
    '   フォルダの隠し属性
    '   Args    :   bolHidden   (R  )   True    : 隠す
    '           :                       False   : 隠さない
    '-------------------------------------------------------------------------------
    Public Sub pFolderHidden(ByVal strFolder As String, ByVal bolHidden As Boolean)
        Dim objInfo As New DirectoryInfo(strFolder)

        If bolHidden = True Then
            ' Or adds the Hidden bit and keeps every attribute already set.
            objInfo.Attributes = objInfo.Attributes Or FileAttributes.Hidden
        Else
            ' And Not clears only the Hidden bit; all other attributes are written back unchanged.
            objInfo.Attributes = objInfo.Attributes And Not FileAttributes.Hidden
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '   フルパスからファイル名
    '-------------------------------------------------------------------------------
    Public Function pGetFilePathName2FileNameNet(ByVal strPathFile As String) As String
        ' Returns the part after the last separator; a path ending in a separator gives an empty
        ' string.
        pGetFilePathName2FileNameNet = Path.GetFileName(strPathFile)
    End Function

    '-------------------------------------------------------------------------------
    '   ファイルの複写
    '   Args    :   bolOverWrite    (R  )   True    : 上書きする
    '   Return  :   ok / failed     (例外は返さない)
    '-------------------------------------------------------------------------------
    Public Function pFileCopy(ByVal strFrom As String,
                              ByVal strTo As String,
                              ByVal bolOverWrite As Boolean) As basComm.eRetCode
        ' Starts as failed and becomes ok only after File.Copy returns, so any exception is
        ' reported as failed and not thrown; examples are an existing target with bolOverWrite
        ' False, or a folder standing where the target file should go.
        pFileCopy = basComm.eRetCode.failed
        Try
            File.Copy(strFrom, strTo, bolOverWrite)
            pFileCopy = basComm.eRetCode.ok
        Catch ex As Exception
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '   ファイルの削除
    '   Args    :   strErr      (RW )   エラーメッセージ
    '-------------------------------------------------------------------------------
    Public Sub pFileDelete(ByVal strPathFile As String, ByRef strErr As String)
        ' File.Delete does not throw for a missing file, so only failures such as a locked file, a
        ' bad path or missing permission put the exception message into strErr; on success strErr
        ' keeps whatever value the caller passed.
        Try
            File.Delete(strPathFile)
        Catch ex As Exception
            strErr = ex.Message
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '   フォルダをエクスプローラで開く
    '-------------------------------------------------------------------------------
    Public Sub pOpenExplorer(ByVal strFolder As String)
        ' Quoted like pOpenTextFile, so a folder path with spaces arrives as one argument.
        Call Process.Start("explorer.exe", """" & strFolder & """")
    End Sub

End Module
