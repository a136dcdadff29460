' Records Pass results for scanned products at one process station and attaches a camera snapshot
' to each commit. On load the form builds the statistics and station objects, restores the
' project, station and production line saved in My.Settings, and creates the FTP client; any
' failure there closes the form. Once the form is shown, a pool thread grabs camera frames,
' displays them and keeps a copy in _lastImg under _imglock. BtnCommit saves and uploads that
' copy, then commits one result per barcode through _utsApp. Statistics callbacks and station
' changes come back through the implemented observer interfaces to refresh the status strip.
Imports System.IO
Imports System.Threading
Imports System.Drawing.Imaging

Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.TestResult.TestResultEnum

Imports OpenCvSharp
Imports OpenCvSharp.Extensions

Public Class FrmMain
    Implements IStatisticsObserver
    Implements IProcessStation
    Implements IProductionLine

    Private _ftp As FtpService
    Private _utsApp As UtsAppForm
    Private _checkStatistics As Statistics
    ''' <summary>
    ''' Enter in the barcode box types this character, and BtnCommit splits the box text on it, so
    ''' several products can be committed at once.
    ''' </summary>
    Private _snSeparator As Char = "|"c

    ''' <summary>
    ''' Owned by the capture thread: created lazily there and disposed and set to Nothing whenever a
    ''' read returns an empty frame.
    ''' </summary>
    Private _camera As VideoCapture
    ''' <summary>
    ''' Written by the capture thread and read by BtnCommit, both only inside SyncLock _imglock; it
    ''' stays Nothing until the first frame arrives.
    ''' </summary>
    Private _lastImg As Bitmap
    Private ReadOnly _imglock As Object = New Object()

    '更新序列线信息
    Public Sub ProductionLineChanged() Implements IProductionLine.ProductionLineChanged
        ' Runs on every selection change, so the status label and the saved setting always follow
        ' the combo text.
        TssLblProductionLine.Text = CboProductionLines.Text
        My.Settings.ProductionLine = CboProductionLines.Text
    End Sub
    ''' <summary>
    ''' Called by _utsApp because Load registers this form with AddStationObserver; the names are
    ''' saved so the next Load can restore the same station.
    ''' </summary>
    Public Sub StationChanged() Implements IProcessStation.StationChanged
        '保存工位&工序信息
        My.Settings.Project = _utsApp.ProcessStation.ParentProject.Name
        My.Settings.ProcessStation = _utsApp.ProcessStation.Name
        '更新产线信息
        UpdateStation(_utsApp.ProcessStation.ParentProject.Name, _utsApp.ProcessStation.Name)
    End Sub
    Public Sub UpdateStation(projectName As String, stationName As String)
        If String.IsNullOrWhiteSpace(projectName) OrElse
            String.IsNullOrWhiteSpace(stationName) Then
            TssLblStaion.Text = "Invalid Station"
            Return
        End If
        TssLblStaion.Text = $"{projectName} - {stationName}"
    End Sub

    '更新全部的测试计数
    Public Sub UpdateFailCount(failCount As Integer) Implements IStatisticsObserver.UpdateFailCount
        ' D4 pads to four digits, e.g. 7 shows as "Fail:0007"; counts above 9999 show all their
        ' digits.
        TssLblFailCount.Text = $"Fail:{failCount:D4}"
    End Sub
    Public Sub UpdatePassCount(passCount As Integer) Implements IStatisticsObserver.UpdatePassCount
        TssLblPassCount.Text = $"Pass:{passCount:D4}"
    End Sub
    Public Sub UpdateValidCount(validCount As Integer) Implements IStatisticsObserver.UpdateValidCount
        TssLblValidCount.Text = $"Valid:{validCount:D4}"
    End Sub
    Public Sub UpdateInvalidCount(invalidCount As Integer) Implements IStatisticsObserver.UpdateInvalidCount
        TssLblInvalidCount.Text = $"Invalid:{invalidCount:D4}"
    End Sub
    Public Sub UpdateSumCount(sumCount As Integer) Implements IStatisticsObserver.UpdateSumCount
        TsLblCheckSum.Text = $"Sum:{sumCount:D4}"
    End Sub
    Public Sub UpdateYield([yield] As Double) Implements IStatisticsObserver.UpdateYield
        ' The first matching case wins and each bound is strict, so exactly 90 is Green and
        ' exactly 75 is Orange.
        Select Case [yield]
            Case Is > 90
                TssLblYield.ForeColor = Color.DarkGreen
            Case Is > 75
                TssLblYield.ForeColor = Color.Green
            Case Is > 60
                TssLblYield.ForeColor = Color.Orange
            Case Is > 40
                TssLblYield.ForeColor = Color.OrangeRed
            Case Else
                TssLblYield.ForeColor = Color.Red
        End Select
        ' F2 rounds to two decimals, e.g. 87.456 shows as "Yield:87.46%".
        TssLblYield.Text = $"Yield:{[yield]:F2}%"
    End Sub

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Makes the saved ProductionLine, Project and ProcessStation values survive restarts.
        My.Application.SaveMySettingsOnExit = True

        '初始化复写统计信息处理
        _checkStatistics = New Statistics
        _checkStatistics.AddStatisticsObserver(Me)

        _utsApp = New UtsAppForm
        _utsApp.AddStationObserver(Me)

        '加载此产线的USTForm，并初始化LabKey
        Try
            _utsApp.Initialize()
            ' Restores the project and station chosen in the previous session.
            _utsApp.LoadStation(My.Settings.Project, My.Settings.ProcessStation)
        Catch ex As Exception
            MsgBox($"Initialize UTSForm Error:{ex.Message}")
            ' Close followed by Return skips the remaining setup; FormClosing still runs and
            ' disposes _utsApp.
            Close()
            Return
        End Try

        '实例化FtpService
        Try
            _ftp = New FtpService(
                _utsApp.License.FtpHost,
                CInt(_utsApp.License.FtpPort),
                _utsApp.License.FtpUser,
                _utsApp.License.FtpPwd
            )
        Catch ex As Exception
            MsgBox($"Initialize FtpService Error:{ex.Message}")
            Close()
            Return
        End Try


        '产线数据库
        CboProductionLines.Items.Clear()
        CboProductionLines.Items.AddRange(_utsApp.ProductionLines.GetLineNames)
        ' IndexOf gives -1 when the saved line is no longer listed, which leaves the combo with no
        ' selection.
        CboProductionLines.SelectedIndex = CboProductionLines.Items.IndexOf(My.Settings.ProductionLine)

        '清空序列号
        RtxBarcodeSn.Clear()

        Text = $"{Application.ProductName} {Application.ProductVersion}"
    End Sub

    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveLogFile()
        _utsApp.Dispose()
        CloseForm()
    End Sub

    Private Sub CloseForm()
        Me.Text = "Goodbye World."
        ' Fades the window out over about twenty 50 ms steps, roughly a second, while blocking the
        ' UI thread.
        For i As Double = 1 To 0 Step -0.05
            Threading.Thread.Sleep(50)
            Me.Opacity = i
        Next
    End Sub

    Private Sub RtxBarcodeSn_KeyDown(sender As Object, e As KeyEventArgs) Handles RtxBarcodeSn.KeyDown
        ' Enter on a non-blank box inserts the separator instead of a new line; on an empty box
        ' the key passes through unchanged.
        If e.KeyCode = Keys.Enter AndAlso Not String.IsNullOrWhiteSpace(RtxBarcodeSn.Text) Then
            My.Computer.Keyboard.SendKeys($"{_snSeparator}")
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub


    '提交按下事件
    Private Sub BtnCommit_Click(sender As Object, e As EventArgs) Handles BtnCommit.Click

        '判断工位是否正确加载
        If _utsApp.ProcessStation Is Nothing Then
            MsgBox("请选择项目与测试站后再尝试录入！")
            Return
        End If

        '取出序列号
        Dim barcodes As String = RtxBarcodeSn.Text
        If String.IsNullOrWhiteSpace(barcodes) Then
            MsgBox("请输入合法的序列号！")
            Return
        End If

        '拆分序列号，即同时录入多个产品
        Dim pArray As String() = barcodes.Split({_snSeparator}, StringSplitOptions.RemoveEmptyEntries)
        If pArray.Count = 0 Then Return

        '准备
        Dim outPath = Path.Combine(Application.StartupPath, "Img")
        ' Station ID padded to four digits plus a timestamp to the second, e.g. station 3 gives
        ' "0003_" followed by the time; two commits in the same second reuse the same name.
        Dim imgName = $"{_utsApp.ProcessStation.StationID:D4}_{Now:yyyyMMddHHmmss}.jpg"
        Dim imgNamePath = Path.Combine(outPath, imgName)
        ' All barcodes of one commit share this single remote image path, filed under the project
        ' index padded to four digits.
        Dim imgFtppath = $"/uts_belnerio/Image/Q1/{_utsApp.ProcessStation.ParentProject.Index:D4}/{imgName}"

        If Not Directory.Exists(outPath) Then
            Directory.CreateDirectory(outPath)
        End If

        '上传图片
        Try
            ' Saving inside the lock keeps the capture thread from disposing or replacing the
            ' bitmap mid-save; with no frame yet the call throws and lands in the Catch.
            SyncLock _imglock
                _lastImg.Save(imgNamePath, ImageFormat.Jpeg)
            End SyncLock
            ' The upload runs after the lock is released, so frame capture is not held up by the
            ' network.
            _ftp.UploadFile(imgFtppath, imgNamePath)
        Catch exf As Exception
            MsgBox($"上传产品图像失败：{exf.Message}")
            ' A failed save or upload aborts the whole commit before any barcode is recorded.
            Return
        End Try

        '遍历多个序列号产品，将测试结果录入
        For Each barcode As String In pArray

            ' Each barcode is committed on its own; a failure counts as invalid, shows a message
            ' and moves on to the next barcode.
            Try

                '填充记录
                FillTestResult(barcode, imgFtppath)

                '录入KEY
                _utsApp.CommitTestResult()

                ' The pass count rises only after CommitTestResult has returned without throwing.
                _checkStatistics.AddPassCount()

                '写入日志
                AppendRecord(True,
                             _utsApp.ProcessStation.ParentProject.Index,
                             _utsApp.ProcessStation.StationID,
                             _utsApp.TestResult.OrderID,
                             _utsApp.TestResult.DUT_SN,
                             "Pass")

                LblResult.Text = $"{_utsApp.ProcessStation.ParentProject.Index:D2}-{_utsApp.ProcessStation.StationID:D2}-{_utsApp.TestResult.OrderID:D6}-{_utsApp.TestResult.DUT_SN} 录入成功"
                LblResult.ForeColor = Color.Green

            Catch ex As Exception
                _checkStatistics.AddInvalidCount()

                MsgBox($"测试结果录入失败：{ex.Message}")

                ' Shows whatever DUT_SN holds at that point, which is the failing barcode only if
                ' FillTestResult got that far.
                LblResult.Text = $"{_utsApp.TestResult.DUT_SN} 录入失败"
                LblResult.ForeColor = Color.Red

            End Try
        Next

        '全部序列号录入完成，可有序列号状态判断，对面板UI做处理
        TestResultCommitted()

    End Sub


    Public Sub FillTestResult(barcodeSn As String, imgPath As String)

        '本站复写统计不经过数据库，不需要避免已经录入过，直接默认不存在录入过，写入此站数据
        _utsApp.TestResult.ResetTestResult()

        '填入开始时间、产线、产品与结果
        '开始时间
        _utsApp.TestResult.ProductionLineID = _utsApp.ProductionLine(CboProductionLines.Text).ID
        _utsApp.TestResult.StartTime = Now
        _utsApp.TestResult.DUT_SN = barcodeSn
        ' This station always records Pass; only the commit itself can fail.
        _utsApp.TestResult.TestResult = TestResult.TestResultEnum.Pass
        _utsApp.TestResult.AddCustomRecord("ImagePath", imgPath)
    End Sub

    Public Sub TestResultCommitted()
        RtxBarcodeSn.Focus()
        RtxBarcodeSn.SelectAll()
    End Sub

    Private Sub TsChangeStation_Click(sender As Object, e As EventArgs) Handles TsChangeStation.Click
        Try
            '选择工位和工序，切换工位
            _utsApp.ChangeStation()
        Catch ex As Exception
            MsgBox($"ChangeStation Error:{ex.Message}")
        End Try
    End Sub


    Private Sub AppendRecord(checkResult As Boolean,
                             pid As Integer, sid As Integer,
                             order As Integer,
                             barcode As String, log As String)
        ' Static locals keep their values between calls: when the 256th call arrives, the 255
        ' lines already shown are saved to a file, the box is cleared and numbering restarts at 1.
        Static SaveLogThreshold As Integer = 256
        Static Recordcount As Integer = 1

        ' 检查是否需要保存并重置
        RtxRecord.Enabled = False

        If Recordcount >= SaveLogThreshold Then
            SaveLogFile()
            RtxRecord.Clear()
            Recordcount = 1
        End If

        ' 添加序号
        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.Black
        RtxRecord.AppendText($"{Recordcount:D4} ")

        ' 添加当前时间
        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.DarkBlue
        RtxRecord.AppendText($"{Now:MMdd_HH:mm:ss} ")

        ' 添加项目产品信息
        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.Black
        RtxRecord.AppendText($"{pid:D2}-")

        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.Black
        RtxRecord.AppendText($"{sid:D2} ")

        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.DarkSeaGreen
        RtxRecord.AppendText($"{order:D6} ")

        RtxRecord.SelectionStart = RtxRecord.TextLength
        RtxRecord.SelectionColor = Color.DarkOrange
        ' Right-aligns the barcode in eight characters; longer barcodes are written in full.
        RtxRecord.AppendText($"{barcode,8} ")

        ' 添加自定义日志
        RtxRecord.SelectionStart = RtxRecord.TextLength
        ' Green for a successful record and red otherwise.
        RtxRecord.SelectionColor = IIf(checkResult, Color.Green, Color.Red)
        RtxRecord.AppendText($"{log}{vbCrLf}")

        Recordcount += 1
        RtxRecord.ScrollToCaret()
        RtxRecord.Enabled = True

    End Sub


    '保存日志
    Private Sub SaveLogFile()
        Dim path2Save As String = $"{Application.StartupPath}\Log"
        ' The timestamp reaches only to the second, so two saves within the same second target the
        ' same file name.
        Dim logFileName As String = $"{path2Save}\Log_{Now:yyyyMMdd_HHmmss}.txt"
        If Not Directory.Exists(path2Save) Then Directory.CreateDirectory(path2Save)
        ' TextTextOleObjs writes plain text, so the colours are not kept in the file.
        RtxRecord.SaveFile(logFileName, RichTextBoxStreamType.TextTextOleObjs)
    End Sub


    Private Sub CboProductionLine_DropDown(sender As Object, e As EventArgs) Handles CboProductionLines.DropDown
        ' The line list is reloaded each time it opens, replacing the earlier names; the chosen
        ' line stays selected while it is still in the list.
        Dim line As String = CboProductionLines.Text
        _utsApp.ProductionLines.LoadProductionLines()
        CboProductionLines.Items.Clear()
        CboProductionLines.Items.AddRange(_utsApp.ProductionLines.GetLineNames)
        CboProductionLines.SelectedIndex = CboProductionLines.Items.IndexOf(line)
    End Sub

    Private Sub CboProductionLines_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboProductionLines.SelectedIndexChanged
        ProductionLineChanged()
    End Sub

    ''' <summary>
    ''' Runs on a pool thread until the form is closed; an empty frame disposes the camera so
    ''' the next pass creates it again.
    ''' </summary>
    Private Sub OpenVideoThread(state As Object)
        Do
            Using img As New Mat()

                ' 初始化摄像头
                If _camera Is Nothing Then
                    ' Opens capture device 0 with whichever backend OpenCV picks, then asks for 4K
                    ' at 20 fps.
                    _camera = New VideoCapture(0, VideoCaptureAPIs.ANY)
                    ' 摄像头设置
                    _camera.Fps = 20              ' 设置帧率
                    _camera.Saturation = 60       ' 设置饱和度
                    _camera.FrameWidth = 3840     ' 设置宽度
                    _camera.FrameHeight = 2160   ' 设置高度
                    _camera.Gain = 60             ' 设置增益
                    _camera.Contrast = 0          ' 设置对比度
                    _camera.Hue = 20              ' 设置色调
                    _camera.Brightness = 0        ' 设置亮度
                    _camera.Exposure = 0          ' 设置曝光
                    ' 尝试打开摄像头
                    If _camera.IsOpened() = False Then
                        Thread.Sleep(1000)  ' 休眠1秒后重试
                    End If
                End If

                ' 尝试获取摄像头图像
                _camera.Read(img)

                ' 检查图像是否有效
                If img.Empty() Then
                    Console.WriteLine("图像为空!")
                    ' 释放资源，准备重新开始
                    _camera.Dispose()
                    _camera = Nothing
                    Continue Do
                Else
                    ' 图像上下左右翻转
                    Cv2.Flip(img, img, -1)

                    ' 将图像设置到 PicProduct，在界面线程上更换并释放上一帧
                    Dim frame As Bitmap = BitmapConverter.ToBitmap(img)
                    Try
                        ' Invoke waits for the UI thread; the old image is disposed only after it
                        ' has been replaced, so the PictureBox never paints a disposed bitmap.
                        PicProduct.Invoke(Sub()
                                              Dim shown As Image = PicProduct.BackgroundImage
                                              PicProduct.BackgroundImageLayout = ImageLayout.Stretch
                                              PicProduct.BackgroundImage = frame
                                              shown?.Dispose()
                                          End Sub)
                    Catch ex As Exception When IsDisposed OrElse Not IsHandleCreated
                        ' 窗体已关闭
                        Exit Do
                    End Try

                    SyncLock _imglock
                        ' A separate bitmap from the displayed one is kept for BtnCommit to
                        ' save; the one it replaces is released.
                        _lastImg?.Dispose()
                        ' The stored snapshot comes from its own conversion, so disposing the
                        ' displayed frame later never touches it.
                        Using copy As Mat = img.Clone
                            _lastImg = BitmapConverter.ToBitmap(copy)
                        End Using
                    End SyncLock
                End If
            End Using

            ' 防止过度占用CPU
            Thread.Sleep(10)

            ' 释放不再需要的资源 (帮助减少 Out of Memory 错误)
            GC.Collect()
        Loop
        ' Reached only through the Exit Do above.
        _camera?.Dispose()
    End Sub

    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '开摄像头
        ThreadPool.QueueUserWorkItem(AddressOf OpenVideoThread)
    End Sub

End Class
