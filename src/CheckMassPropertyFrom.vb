' Collects mass properties for each SolidWorks part file in a chosen folder, shows them in a
' sortable list and can save them as CSV. The execute button gathers .sldprt paths, hides part
' windows and passes the SldWorks instance and the path array to a BackgroundWorker. The worker
' opens each file silently, reads its mass properties, turns them into one comma-separated row and
' closes only the files it opened itself. When the worker ends, the completion handler restores
' part visibility and splits each row into list view columns. The full rows are kept in a
' dictionary keyed by the index stored in each item's Tag, and the CSV export reads them from
' there. Cancellation goes through a shared lock object, and the subfolder option is saved both to
' an INI file and to an XML settings file.
Imports SolidWorks.Interop.sldworks
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Text
Imports SolidWorks.Interop.swconst

''' <summary>
''' Form built around a running SldWorks instance supplied by the caller; every document open, close
''' and visibility change goes through that object.
''' </summary>
Public Class CheckMassPropertyFrom

    'ローカル変数
    Private swApp As SldWorks
    Private FormSettingFilePath As String           'フォームのデータ保存用XMLファイル

    Private DlgTitle As String
    ''' <summary>
    ''' Shared by btnStop_Click and the worker loop, so a cancel request and the worker's check of
    ''' CancellationPending never run at the same time.
    ''' </summary>
    Private SyncLockObj As Object

    Private loadFlag As Boolean = False
    ''' <summary>
    ''' Maps a list view item's Tag, its position in the worker's result array, to the full
    ''' comma-separated row. It is rebuilt after each completed run and read by the CSV export,
    ''' which needs all 40 fields while the list shows only eight.
    ''' </summary>
    Private ListIndexValue As System.Collections.Generic.Dictionary(Of Integer, String)
    ''' <summary>
    ''' Compares list view items by column; installed on load and given the clicked column on each
    ''' header click.
    ''' </summary>
    Private listViewItemSorter As ListViewItemComparer

    'コンストラクタ
    Public Sub New(ByVal swApp As SldWorks, ByVal FormSettingFilePath As String)
        ' Runs first so the designer-created controls exist before any field is set.
        Me.InitializeComponent()

        Me.swApp = swApp
        ' Path of the XML file that restores and stores the subfolder option; read on load,
        ' written when a run starts and when the form closes.
        Me.FormSettingFilePath = FormSettingFilePath
        Me.DlgTitle = "質量特性確認ツール"
        Me.SyncLockObj = New Object()
    End Sub

#Region "フォーム"
    'ロード時の処理
    Private Sub Form_SWMassValList_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        btnStop.Enabled = False

        '初期値設定
        Dim SubFolder As String = INISettings.GetIniString("CheckFile", "SubFolder", My.Application.Info.DirectoryPath & "\SetDefault.ini")
        ' An empty value or "0" leaves the box unchecked; any other value, such as the "1" written
        ' by FormClosing, checks it.
        If Not (SubFolder = "" Or SubFolder = "0") Then
            chkSubFolder.Checked = True
        End If

        '前回設定反映
        If IO.File.Exists(FormSettingFilePath) = True Then
            '保存ファイルが存在する場合、読込実行
            Dim FormDataCls As FormSettingDataClass = Nothing
            ' A settings file that cannot be read or parsed is ignored, and the INI value read
            ' above stays in effect.
            Try
                FormDataCls = XmlSerializeUtilityClass.XMLDeserialze(Of FormSettingDataClass)(FormSettingFilePath)
            Catch ex As Exception

            End Try

            If FormDataCls IsNot Nothing Then
                ' When the XML settings load, their value overrides the one taken from the INI
                ' file.
                chkSubFolder.Checked = FormDataCls.SubFolder

            End If
        End If

        listViewItemSorter = New ListViewItemComparer()
        ' The seven modes cover the first seven columns: file name, folder and configuration
        ' compare as strings; density, mass, volume and surface area compare as numbers.
        listViewItemSorter.ColumnModes = {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.Double, ListViewItemComparer.ComparerMode.Double, ListViewItemComparer.ComparerMode.Double, ListViewItemComparer.ComparerMode.Double}
        ListView1.ListViewItemSorter = listViewItemSorter

        loadFlag = True
    End Sub

    '閉じる
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        loadFlag = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing is refused while a run is active, so the completion handler still has its controls
    ''' to update; the INI flag is written as "1" or "0" whether or not the close goes ahead.
    ''' </summary>
    Private Sub Form_SWMassValList_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If BackgroundWorker1.IsBusy Then
            MessageBox.Show("質量特性取得処理を実行中です。", DlgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            e.Cancel = True
        End If

        Dim WriteVal As String
        If chkSubFolder.Checked Then
            WriteVal = "1"
        Else
            WriteVal = "0"
        End If

        INISettings.WriteValueString("CheckFile", "SubFolder", WriteVal, My.Application.Info.DirectoryPath & "\SetDefault.ini")
    End Sub

    ''' <summary>
    ''' Saves the subfolder option to the XML file after the form has closed; any failure while
    ''' writing or setting permissions is swallowed, so closing never shows an error.
    ''' </summary>
    Private Sub Form_SWMassValList_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '設定保存用クラスをインスタンス化
        Dim FormDataCls As New FormSettingDataClass

        'データクラス更新
        FormDataCls.SubFolder = chkSubFolder.Checked

        'データクラス保存
        Try
            ' Checked before serializing, because the file exists afterwards; the permission rule
            ' is added only to a file this call created.
            Dim fileExists As Boolean = System.IO.File.Exists(FormSettingFilePath)
            XmlSerializeUtilityClass.XMLSerialize(Of FormSettingDataClass)(FormSettingFilePath, FormDataCls)

            'XMLファイルがない場合、Everyoneの書き込み許可設定
            If fileExists = False Then
                SetAccessCtrl(FormSettingFilePath)
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "フォルダ選択"
    '対象フォルダ選択
    Private Sub Button_GetFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_GetFolder.Click
        '参照ボタンがクリックされたとき
        'FolderBrowserDialogクラスのインスタンスを作成
        Using fbd As New FolderBrowserDialog

            '上部に表示する説明テキストを指定する
            fbd.Description = "読み込むフォルダを選択"

            '最初に選択するフォルダを指定する
            'RootFolder以下にあるフォルダである必要がある
            fbd.SelectedPath = txbFolderPath.Text

            'ダイアログを表示する
            If fbd.ShowDialog() = DialogResult.OK Then
                txbFolderPath.Text = fbd.SelectedPath
            End If
        End Using
    End Sub
#End Region

#Region "質量特性取得"
    ''' <summary>
    ''' Validates the folder, collects part files, saves the setting, prepares the UI and starts the
    ''' worker; each failed check returns before any button state changes.
    ''' </summary>
    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click
        ListView1.Items.Clear()

        '実行中判定
        If BackgroundWorker1.IsBusy Then
            MessageBox.Show("質量特性取得処理を実行中です。", DlgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return
        End If

        'フォルダの存在確認
        If txbFolderPath.Text.Length = 0 OrElse Not System.IO.Directory.Exists(txbFolderPath.Text) Then
            MessageBox.Show("フォルダが見つかりません", DlgTitle)
            Return
        End If

        '指定フォルダ内のファイル一覧を取得
        Dim fileFullNames = GetFiles(txbFolderPath.Text, "*.sldprt", chkSubFolder.Checked)
        ' Names starting with ~$ are dropped; for example, "~$Bracket.sldprt" is skipped and
        ' "Bracket.sldprt" is kept.
        Dim files As String() = fileFullNames.Where(Function(s) Strings.Left(System.IO.Path.GetFileName(s), 2) <> "~$").ToArray()

        If files.Length = 0 Then
            MessageBox.Show("対象のファイルが存在しません", DlgTitle)
            Return
        End If

        'UI設定
        btnStop.Enabled = True
        ' Exec and Close stay disabled until RunWorkerCompleted enables them again, so only Stop
        ' acts during a run.
        btnExec.Enabled = False
        btnClose.Enabled = False

        '設定保存用クラスをインスタンス化
        Dim FormDataCls As New FormSettingDataClass

        'データクラス更新
        FormDataCls.SubFolder = chkSubFolder.Checked

        'データクラス保存
        Try
            Dim fileExists As Boolean = System.IO.File.Exists(FormSettingFilePath)
            XmlSerializeUtilityClass.XMLSerialize(Of FormSettingDataClass)(FormSettingFilePath, FormDataCls)

            'XMLファイルがない場合、Everyoneの書き込み許可設定
            If fileExists = False Then
                SetAccessCtrl(FormSettingFilePath)
            End If
        Catch ex As Exception

        End Try

        '実行中表示
        swApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)

        '処理進捗バー初期化
        ProgressBar1.Minimum = 0
        ' The bar counts files, not percent: the worker reports the current file index, so Value
        ' runs from 0 to files.Length.
        ProgressBar1.Maximum = files.Length

        ' The application object and the file list travel to the worker as one argument, which
        ' DoWork reads back as Item1 and Item2.
        Dim dataPack = New Tuple(Of SldWorks, String())(swApp, files)

        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        BackgroundWorker1.RunWorkerAsync(dataPack)

        ' Header clicks start sorting the list only from this point on.
        AddHandler ListView1.ColumnClick, AddressOf listView1_ColumnClick
    End Sub

#Region "対象フォルダ"
    ''' <summary>
    ''' Returns only the top folder's matches unless subfolders are requested.
    ''' </summary>
    Private Function GetFiles(ByVal path As String, ByVal searchPattern As String, ByVal needCheckSubFolder As Boolean) As String()
        If needCheckSubFolder = False Then
            Return System.IO.Directory.GetFiles(path, searchPattern, System.IO.SearchOption.TopDirectoryOnly)
        Else
            Return GetFilesIncludeSubFolder(path, searchPattern)
        End If
    End Function

    ''' <summary>
    ''' Works depth first: a folder's own matches come before those of its subfolders, which are
    ''' taken in the order Directory.GetDirectories returns. An error inside a subfolder drops only
    ''' that branch, but an exception from the folder passed in at the top is not caught here and
    ''' goes to the caller.
    ''' </summary>
    Private Function GetFilesIncludeSubFolder(ByVal path As String, ByVal searchPattern As String) As String()
        Dim allList As New List(Of String)

        allList.AddRange(System.IO.Directory.GetFiles(path, searchPattern, System.IO.SearchOption.TopDirectoryOnly))

        For Each dir As String In System.IO.Directory.GetDirectories(path, "*", System.IO.SearchOption.TopDirectoryOnly)
            Try
                allList.AddRange(GetFilesIncludeSubFolder(dir, searchPattern))
            Catch ex As Exception
                '許可されていないディレクトリとか消えたディレクトリは無視する
            End Try
        Next

        Return allList.ToArray()
    End Function
#End Region

#Region "中止"
    '処理中止
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' A click while no run is in progress only shows a message.
        If BackgroundWorker1.IsBusy = False Then
            MessageBox.Show("質量特性取得処理を実行していません。", DlgTitle)
            Return
        End If

        ' CancelAsync only sets a flag; the worker sees it at the start of its next file, so the
        ' part being read finishes first.
        SyncLock SyncLockObj
            BackgroundWorker1.CancelAsync()
        End SyncLock
    End Sub
#End Region

    ''' <summary>
    ''' Adds an Allow rule that grants FullControl to the Everyone account on top of the file's
    ''' existing rules; it is called only right after the settings file is first created.
    ''' </summary>
    Private Sub SetAccessCtrl(ByVal FilePath As String)
        Dim fi As New IO.FileInfo(FilePath)

        'FileSecurityオブジェクトを作成する
        Dim fs As System.Security.AccessControl.FileSecurity = fi.GetAccessControl()

        'Everyone（すべてのユーザー）に「書き込み」を許可するルール"
        Dim fsar As New System.Security.AccessControl.FileSystemAccessRule("Everyone", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)

        'ルールを追加する
        fs.AddAccessRule(fsar)

        '変更したFileSecurityオブジェクトを設定する
        fi.SetAccessControl(fs)
    End Sub
#End Region

#Region "開く"
    ''' <summary>
    ''' Maps an extension, compared in lower case, to the document type that OpenDoc6 needs; for
    ''' example, "A.SLDPRT" gives swDocPART and any unlisted extension gives swDocNONE.
    ''' </summary>
    Private Function SetswFileType(ByVal FileName As String) As SolidWorks.Interop.swconst.swDocumentTypes_e
        Dim retval As SolidWorks.Interop.swconst.swDocumentTypes_e
        Select Case Path.GetExtension(FileName).ToLower
            Case ".sldprt"
                retval = swDocumentTypes_e.swDocPART
            Case ".sldasm"
                retval = swDocumentTypes_e.swDocASSEMBLY
            Case ".slddrw"
                retval = swDocumentTypes_e.swDocDRAWING
            Case Else
                retval = swDocumentTypes_e.swDocNONE
        End Select
        Return retval
    End Function
#End Region

#Region "質量特性取得"
    ''' <summary>
    ''' Reads the active configuration name and the mass properties of an open model into a new
    ''' MasspropClass. Each COM object obtained here is released in a Finally block. Exceptions are
    ''' not caught, so one ends the whole worker run and RunWorkerCompleted reports it.
    ''' </summary>
    Private Function GetMassProp(ByVal swModel As ModelDoc2) As MasspropClass
        Dim MassPropCls As New MasspropClass

        'コンフィギュレーション
        Dim swConfigMgr As SolidWorks.Interop.sldworks.ConfigurationManager = Nothing
        Dim vConfig As Configuration = Nothing
        Try
            swConfigMgr = swModel.ConfigurationManager
            vConfig = swConfigMgr.ActiveConfiguration
            MassPropCls.ConfigName = vConfig.Name
        Finally
            If vConfig IsNot Nothing Then
                Marshal.ReleaseComObject(vConfig)
                vConfig = Nothing
            End If
            If swConfigMgr IsNot Nothing Then
                Marshal.ReleaseComObject(swConfigMgr)
                swConfigMgr = Nothing
            End If
        End Try

        '質量特性
        Dim swModExt As ModelDocExtension = Nothing
        Dim swMassPro As MassProperty = Nothing
        Dim ptCenter As Object
        Try
            swModExt = swModel.Extension
            swMassPro = swModExt.CreateMassProperty
            ' False makes the values come back in the document's own units instead of system
            ' units.
            swMassPro.UseSystemUnits = False

            '密度
            MassPropCls.Density = swMassPro.Density

            '体積
            MassPropCls.Volume = swMassPro.Volume

            '質量
            MassPropCls.Mass = swMassPro.Mass

            '表面積
            MassPropCls.SurFaceArea = swMassPro.SurfaceArea

            '重心座標を取得
            ptCenter = swMassPro.CenterOfMass
            ' CenterOfMass yields a three-element array ordered X, Y, Z.
            MassPropCls.CenterOfMassX = ptCenter(0)
            MassPropCls.CenterOfMassY = ptCenter(1)
            MassPropCls.CenterOfMassZ = ptCenter(2)

            '質量中心を原点として、主軸の方向余弦を取得
            ptCenter = swMassPro.PrincipleAxesOfInertia(0) 'Ix
            MassPropCls.Ix_X = ptCenter(0)
            MassPropCls.Ix_Y = ptCenter(1)
            MassPropCls.Ix_Z = ptCenter(2)
            ptCenter = swMassPro.PrincipleAxesOfInertia(1) 'Iy
            MassPropCls.Iy_X = ptCenter(0)
            MassPropCls.Iy_Y = ptCenter(1)
            MassPropCls.Iy_Z = ptCenter(2)
            ptCenter = swMassPro.PrincipleAxesOfInertia(2) 'Iz
            MassPropCls.Iz_X = ptCenter(0)
            MassPropCls.Iz_Y = ptCenter(1)
            MassPropCls.Iz_Z = ptCenter(2)

            '重心を原点として、主軸のモーメントを取得
            ptCenter = swMassPro.PrincipleMomentsOfInertia 'Px,py,Pz
            MassPropCls.Px = ptCenter(0)
            MassPropCls.Py = ptCenter(1)
            MassPropCls.Pz = ptCenter(2)

            '重心を原点として、座標系に対する慣性モーメントを取得
            ptCenter = swMassPro.GetMomentOfInertia(0) 'Lxx,Lxy,Lxz,Lyx,Lyy,Lyz,Lzx,Lzy,Lzz
            MassPropCls.Lxx = ptCenter(0)
            MassPropCls.Lxy = ptCenter(1)
            MassPropCls.Lxz = ptCenter(2)
            MassPropCls.Lyx = ptCenter(3)
            MassPropCls.Lyy = ptCenter(4)
            MassPropCls.Lyz = ptCenter(5)
            MassPropCls.Lzx = ptCenter(6)
            MassPropCls.Lzy = ptCenter(7)
            MassPropCls.Lzz = ptCenter(8)

            '座標系の原点として、座標系に対する慣性モーメントを取得
            ptCenter = swMassPro.GetMomentOfInertia(1) 'ixx,ixy,ixz,iyx,iyy,iyz,izx,izy,izz
            MassPropCls.ixx = ptCenter(0)
            MassPropCls.ixy = ptCenter(1)
            MassPropCls.ixz = ptCenter(2)
            MassPropCls.iyx = ptCenter(3)
            MassPropCls.iyy = ptCenter(4)
            MassPropCls.iyz = ptCenter(5)
            MassPropCls.izx = ptCenter(6)
            MassPropCls.izy = ptCenter(7)
            MassPropCls.izz = ptCenter(8)

        Finally
            If swMassPro IsNot Nothing Then
                Marshal.ReleaseComObject(swMassPro)
                swMassPro = Nothing
            End If
            If swModExt IsNot Nothing Then
                Marshal.ReleaseComObject(swModExt)
                swModExt = Nothing
            End If
        End Try

        Return MassPropCls
    End Function
#End Region

#Region "出力処理"
    'ヘッダを設定する
    Private Function SetHeader_MassProp() As String
        ' Lists the 40 column names in the order GetMassList writes its values; the CSV export
        ' writes the same header text itself, so the two must change together.
        Dim ResultStr As New StringBuilder(512)

        'ヘッダ行
        ResultStr.AppendCSVC("ファイル名")
        ResultStr.AppendCSVC("フォルダ名")
        ResultStr.AppendCSVC("コンフィギュレーション")
        ResultStr.AppendCSVC("密度")
        ResultStr.AppendCSVC("質量")
        ResultStr.AppendCSVC("体積")
        ResultStr.AppendCSVC("表面積")
        ResultStr.AppendCSVC("重心X")
        ResultStr.AppendCSVC("重心Y")
        ResultStr.AppendCSVC("重心Z")
        ResultStr.AppendCSVC("Ix_X")
        ResultStr.AppendCSVC("Ix_Y")
        ResultStr.AppendCSVC("Ix_Z")
        ResultStr.AppendCSVC("Iy_X")
        ResultStr.AppendCSVC("Iy_Y")
        ResultStr.AppendCSVC("Iy_Z")
        ResultStr.AppendCSVC("Iz_X")
        ResultStr.AppendCSVC("Iz_Y")
        ResultStr.AppendCSVC("Iz_Z")
        ResultStr.AppendCSVC("Px")
        ResultStr.AppendCSVC("Py")
        ResultStr.AppendCSVC("Pz")
        ResultStr.AppendCSVC("Lxx")
        ResultStr.AppendCSVC("Lxy")
        ResultStr.AppendCSVC("Lxz")
        ResultStr.AppendCSVC("Lyx")
        ResultStr.AppendCSVC("Lyy")
        ResultStr.AppendCSVC("Lyz")
        ResultStr.AppendCSVC("Lzx")
        ResultStr.AppendCSVC("Lzy")
        ResultStr.AppendCSVC("Lzz")
        ResultStr.AppendCSVC("Ixx")
        ResultStr.AppendCSVC("Ixy")
        ResultStr.AppendCSVC("Ixz")
        ResultStr.AppendCSVC("Iyx")
        ResultStr.AppendCSVC("Iyy")
        ResultStr.AppendCSVC("Iyz")
        ResultStr.AppendCSVC("Izx")
        ResultStr.AppendCSVC("Izy")
        ResultStr.AppendCSVC("Izz")

        Return ResultStr.ToString
    End Function

    ''' <summary>
    ''' Exact zero is written as "0.0"; other values use the pattern, so 12.34567 with "##0.###"
    ''' gives "12.346" and 1234.5 gives "1234.5".
    ''' </summary>
    Private Function Format_A(ByVal v As Double, ByVal Fmt As String) As String
        If v = 0 Then
            Return "0.0"
        Else
            Return v.ToString(Fmt)
        End If
    End Function

    ''' <summary>
    ''' Appends one row for a part: file name, folder, then 38 fields, which are either the
    ''' configuration name and 37 formatted values or 38 empty fields.
    ''' </summary>
    Private Sub GetMassList(ByVal MassPropCls As MasspropClass, ByVal OpenFileName As String, ByVal ResultStr As System.Text.StringBuilder)
        ' Up to three decimals with no trailing zeros and at least one integer digit.
        Dim Fmt As String = "##0.###"

        ResultStr.AppendCSVC(Path.GetFileName(OpenFileName))
        ResultStr.AppendCSVC(Path.GetDirectoryName(OpenFileName))

        ' When every numeric property is zero, the values are treated as unreadable and even the
        ' configuration name is left empty, so the row keeps its 40 columns but shows no data.
        If MassPropCls.Density = 0 And MassPropCls.Mass = 0 And MassPropCls.Volume = 0 And MassPropCls.SurFaceArea = 0 And MassPropCls.CenterOfMassX = 0 And MassPropCls.CenterOfMassY = 0 And MassPropCls.CenterOfMassZ = 0 And MassPropCls.Ix_X = 0 And MassPropCls.Ix_Y = 0 And MassPropCls.Ix_Z = 0 And MassPropCls.Iy_X = 0 And MassPropCls.Iy_Y = 0 And MassPropCls.Iy_Z = 0 And MassPropCls.Iz_X = 0 And MassPropCls.Iz_Y = 0 And MassPropCls.Iz_Z = 0 And MassPropCls.Px = 0 And MassPropCls.Py = 0 And MassPropCls.Pz = 0 And MassPropCls.Lxx = 0 And MassPropCls.Lxy = 0 And MassPropCls.Lxz = 0 And MassPropCls.Lyx = 0 And MassPropCls.Lyy = 0 And MassPropCls.Lyz = 0 And MassPropCls.Lzx = 0 And MassPropCls.Lzy = 0 And MassPropCls.Lzz = 0 And MassPropCls.ixx = 0 And MassPropCls.ixy = 0 And MassPropCls.ixz = 0 And MassPropCls.iyx = 0 And MassPropCls.iyy = 0 And MassPropCls.iyz = 0 And MassPropCls.izx = 0 And MassPropCls.izy = 0 And MassPropCls.izz = 0 Then
            '全てが0の場合、情報が取得できなかったと判断し、空白を追記する
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
            ResultStr.AppendCSVC("")
        Else
            ResultStr.AppendCSVC(MassPropCls.ConfigName)
            ResultStr.AppendCSVC(Format_A(MassPropCls.Density, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Mass, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Volume, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.SurFaceArea, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.CenterOfMassX, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.CenterOfMassY, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.CenterOfMassZ, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Ix_X, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Ix_Y, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Ix_Z, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iy_X, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iy_Y, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iy_Z, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iz_X, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iz_Y, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Iz_Z, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Px, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Py, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Pz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lxx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lxy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lxz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lyx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lyy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lyz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lzx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lzy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.Lzz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.ixx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.ixy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.ixz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.iyx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.iyy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.iyz, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.izx, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.izy, Fmt))
            ResultStr.AppendCSVC(Format_A(MassPropCls.izz, Fmt))

        End If

    End Sub
#End Region

#Region "処理実行"
    ''' <summary>
    ''' Runs on a worker thread. For each path it checks for cancellation, reports progress at most
    ''' about once a second, opens the file silently and adds a row for each part it reads. The
    ''' counts and the rows go back through e.Result.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim OpenFileErrCount As Integer = 0         'Openファイル失敗カウント
        Dim NotExistsCount As Integer = 0           'ファイル無しカウント
        Dim SuccessCount As Integer = 0             '成功カウント
        Dim OpenErrors As Integer                   'Openエラー
        Dim OpenWarnings As Integer                 'Open警告

        '引数を設定
        Dim worker As BackgroundWorker = TryCast(sender, BackgroundWorker)
        ' Unpacks the tuple built in btnExec_Click.
        Dim dataPack = TryCast(e.Argument, Tuple(Of SldWorks, String()))
        Dim swApp = dataPack.Item1
        Dim files = dataPack.Item2

        Dim ResultList = New List(Of String)(files.Length)

        Dim ResultStr As New StringBuilder(512)

        '許容誤差 msec
        Dim MaxDelayMSec As Integer = 1000
        Dim progressWatch As Stopwatch = Stopwatch.StartNew()

        For Index As Integer = 0 To files.Length - 1
            SyncLock SyncLockObj
                ' Checked before each file under the same lock as btnStop_Click; setting e.Cancel
                ' and returning drops every row collected so far.
                If worker.CancellationPending Then
                    e.Cancel = True
                    Return
                End If
            End SyncLock

            ' Reports the loop index rather than a percent; with 250 files, a report at index 100
            ' makes the handler show 40%.
            If progressWatch.ElapsedMilliseconds >= MaxDelayMSec Then
                worker.ReportProgress(Index)
                progressWatch.Stop()
                progressWatch.Restart()
            End If

            'メモリをクリア
            ResultStr.Clear()

            'ファイル情報を設定
            Dim OpenFileName As String = files(Index)
            ' For paths from btnExec_Click this gives swDocPART, since only *.sldprt files were
            ' collected.
            Dim swFileType As SolidWorks.Interop.swconst.swDocumentTypes_e = SetswFileType(OpenFileName)
            Dim FileName As String = Path.GetFileName(OpenFileName)
            Dim FilePath As String = Path.GetDirectoryName(OpenFileName)

            'ファイルを開く
            Dim swOpenOptions As SolidWorks.Interop.swconst.swOpenDocOptions_e = SolidWorks.Interop.swconst.swOpenDocOptions_e.swOpenDocOptions_Silent
            ' A file can disappear between listing and opening; such paths are counted as missing.
            If IO.File.Exists(OpenFileName) Then
                'ファイル存在する場合、
                Dim swModel As ModelDoc2 = swApp.OpenDoc6(OpenFileName, swFileType, swOpenOptions, "", OpenErrors, OpenWarnings)
                If swModel IsNot Nothing Then
                    Try
                        '質量特性を取得する
                        Dim MassPropCls As MasspropClass = GetMassProp(swModel)

                        'リストを出力する
                        GetMassList(MassPropCls, OpenFileName, ResultStr)

                        ' Only parts that were read reach ResultList, in file order; that position
                        ' later becomes each list view item's Tag.
                        ResultList.Add(ResultStr.ToString)

                        ' Only the part this run opened is closed, so no part stays loaded while
                        ' the next one opens. A part that was already open stays open.
                        If (OpenWarnings And SolidWorks.Interop.swconst.swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen) = 0 Then swApp.CloseDoc(OpenFileName)
                    Finally
                        ' Released even when reading fails, so the COM reference does not outlive
                        ' this iteration.
                        If swModel IsNot Nothing Then
                            Marshal.ReleaseComObject(swModel)
                            swModel = Nothing
                        End If
                    End Try
                    SuccessCount += 1
                Else
                    'ファイルを開けない場合
                    ResultStr.AppendCSVC(FileName).AppendCSVC(FilePath).Append(",,,,,,,").Append("ﾌｧｲﾙが開けない")
                    ' Reported in the result tuple as an open failure.
                    OpenFileErrCount += 1
                End If
            Else
                'ファイル存在しない場合
                ResultStr.AppendCSVC(FileName).AppendCSVC(FilePath).Append(",,,,,,,").Append("ﾌｧｲﾙがない")
                NotExistsCount += 1
            End If

        Next

        ' Item1 is the total file count, Item2 the parts opened and read, Item3 the open failures,
        ' Item4 the missing files and Item5 the rows.
        Dim result = New Tuple(Of Integer, Integer, Integer, Integer, String())(files.Length, SuccessCount, OpenFileErrCount, NotExistsCount, ResultList.ToArray())

        e.Result = result
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        ' Value is the file index, and Math.Round gives whole percents; for example, 37 of 120
        ' files shows 31%.
        ToolStripStatusLabel1.Text = Math.Round(ProgressBar1.Value * 100 / ProgressBar1.Maximum) & "%"
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker ends: it restores the buttons and part visibility,
    ''' then either reports an error or cancellation or fills the list from the returned rows.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        'UI更新
        btnStop.Enabled = False
        btnExec.Enabled = True
        btnClose.Enabled = True

        ' Done before the error and cancel branches, so part windows become visible again however
        ' the run ended.
        swApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)

        If (e.Error IsNot Nothing) Then
            ' スレッド処理中に例外が発生した場合
            MessageBox.Show("質量特性取得中に例外発生" + vbCrLf + e.Error.Message, DlgTitle)
            ProgressBar1.Value = 0
            ' Reading e.Result after an error or a cancel would throw, so both branches return
            ' before it.
            Return
        ElseIf e.Cancelled Then
            'キャンセルされた場合
            MessageBox.Show("処理が中止されました。", DlgTitle)
            ProgressBar1.Value = 0
            Return
        End If

        ProgressBar1.Value = ProgressBar1.Maximum

        Dim result = TryCast(e.Result, Tuple(Of Integer, Integer, Integer, Integer, String()))
        Dim AllCount As Integer = result.Item1
        Dim SuccessCount As Integer = result.Item2
        Dim OpenFileErrCount As Integer = result.Item3
        Dim NotExistsCount As Integer = result.Item4
        Dim ResultList = result.Item5

        Dim ListArray As New ArrayList

        ListIndexValue = New Dictionary(Of Integer, String)

        For Index As Integer = 0 To ResultList.Length - 1
            ' Each row is split on commas: element 0 is the file name, and elements 1 to 7 are the
            ' folder, configuration, density, mass, volume, surface area and center X.
            ListArray.Add(ResultList(Index).Split(","c))
            ' Keyed by the same index stored in Tag below, so sorting the list keeps each item
            ' linked to its full row.
            ListIndexValue.Add(Index, ResultList(Index))
        Next

        For Index As Integer = 0 To ListArray.Count - 1
            ' アイテムをリストビューに追加
            Dim LVI As ListViewItem = ListView1.Items.Add(ListArray(Index)(0))

            LVI.Tag = Index
            For i As Integer = 0 To 6
                LVI.SubItems.Add(ListArray(Index)(i + 1))
            Next
        Next

        ' Value equals Maximum at this point, so this shows 100%.
        ToolStripStatusLabel1.Text = ProgressBar1.Value / ProgressBar1.Maximum * 100 & "%"
    End Sub
#End Region

#Region "CSV出力"
    Private Sub btnCsv_Click(sender As Object, e As EventArgs) Handles btnCsv.Click
        If ListView1.Items.Count = 0 Then
            MessageBox.Show("出力対象データがありません", "質量特性確認ツール")
            Return
        End If

        Using Dlg = New SaveFileDialog
            Dlg.Filter = "CSVファイル(*.csv)|*.csv"
            Dlg.Title = "名前を付けて保存"
            If Dlg.ShowDialog() = DialogResult.OK Then
                Try
                    ' UTF-8 without a byte order mark.
                    Dim enc As Encoding = New UTF8Encoding(False)
                    Using sr As New StreamWriter(Dlg.FileName, False, enc)
                        ' The header names match the 40 fields of each stored row.
                        sr.WriteLine("ファイル名,フォルダ名,コンフィギュレーション,密度,質量,体積,表面積,重心X,重心Y,重心Z,Ix_X,Ix_Y,Ix_Z,Iy_X,Iy_Y,Iy_Z,Iz_X,Iz_Y,Iz_Z,Px,Py,Pz,Lxx,Lxy,Lxz,Lyx,Lyy,Lyz,Lzx,Lzy,Lzz,Ixx,Ixy,Ixz,Iyx,Iyy,Iyz,Izx,Izy,Izz")
                        For index As Integer = 0 To ListView1.Items.Count - 1
                            ' Rows are written in the list's current display order, so a sorted
                            ' list gives a sorted file; the Tag finds each item's full row.
                            Dim line As String = ListIndexValue(CInt(ListView1.Items(index).Tag))
                            ' A row ending in a comma loses that comma, so no extra empty column
                            ' is written.
                            If Strings.Right(line, 1) = "," Then
                                line = Strings.Left(line, line.Length - 1)
                            End If
                            sr.WriteLine(line)
                        Next
                        sr.Close()
                    End Using

                    MessageBox.Show("指定された出力先への出力が完了しました", "質量特性確認ツール")
                Catch ex As Exception
                    MessageBox.Show("結果をCSVに出力することができません。" & vbCrLf & ex.Message, DlgTitle)
                End Try
            End If
        End Using
    End Sub
#End Region

#Region "一覧表ソート処理"
    'カラムヘッダークリック
    Private Sub listView1_ColumnClick(sender As Object, e As ColumnClickEventArgs)
        'クリックされて列番号を、ListViewItemSorterを通して渡す
        listViewItemSorter.Column = e.Column
        ' Sort uses listViewItemSorter with the clicked column set just above.
        ListView1.Sort()
    End Sub

#End Region

End Class
