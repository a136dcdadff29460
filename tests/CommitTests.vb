Imports System.IO
Imports System.Reflection
Imports OpenCvSharp
Imports UTS_Core.UTSModule.Test.TestResult

Public Class CommitTests
    ''' <summary>
    ''' Reads a private instance field of FrmMain by reflection, so the tests can reach _utsApp,
    ''' _lastImg and _camera. An undeclared name gives Nothing, and the following GetValue or
    ''' SetValue then fails.
    ''' </summary>
    Private Shared Function Field(name As String) As FieldInfo
        Return GetType(FrmMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    ''' <summary>Commits one serial through UtsAppForm as FrmMain fills it.</summary>
    Private Shared Sub Commit(app As UtsAppForm, sn As String)
        ' Clears the previous serial's line, order, time and custom records first, so nothing from
        ' an earlier commit leaks into this row.
        app.TestResult.ResetTestResult()
        app.TestResult.DUT_SN = sn
        app.TestResult.TestResult = TestResultEnum.Pass
        app.CommitTestResult()
    End Sub

    Private Shared Function Rows(table As String, sn As String) As DataRowCollection
        Return Sql($"select * from {table} where DUT_SN = @p0", sn).Rows
    End Function

    <Fact>
    Sub CommitRecordsEachSerialAndUploadsThePhoto()
        Using frm As New FrmMain
            Answering(AddressOf frm.Show)
            ' _utsApp is the UtsAppForm that FrmMain commits through, so loading a station on it
            ' changes what the form's commit button does.
            Dim app = CType(Field("_utsApp").GetValue(frm), UtsAppForm)
            app.LoadStation("BLV-12", "A1")
            Assert.Equal("BLV-12 - A1", frm.TssLblStaion.Text)
            ' A 4x4 bitmap in _lastImg gives the commit a photo to upload for the valid serial.
            Field("_lastImg").SetValue(frm, New Bitmap(4, 4))

            ' No line chosen: the serial counts as invalid.
            frm.RtxBarcodeSn.Text = "S2"
            Assert.Equal(1, Answering(AddressOf frm.BtnCommit.PerformClick))
            Assert.Empty(Rows("TestLog_0001_0001", "S2"))

            frm.CboProductionLines.SelectedItem = "Q1"
            ' Opening the line list again keeps Q1 chosen.
            GetType(ComboBox).GetMethod("OnDropDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.CboProductionLines, {EventArgs.Empty})
            ' TextKeyboard.SendKeys types only into a text box that has focus. The box must
            ' therefore hold focus for Enter to leave the '|' separator that the assertion below
            ' expects.
            frm.RtxBarcodeSn.Focus()
            frm.RtxBarcodeSn.Text = "S1"
            ' The caret goes after "S1" (length 2), so the separator and then S7 are inserted at
            ' the end.
            frm.RtxBarcodeSn.SelectionStart = 2
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.RtxBarcodeSn, {New KeyEventArgs(Keys.Enter)})
            frm.RtxBarcodeSn.SelectedText = "S7"
            Assert.Equal("S1|S7", frm.RtxBarcodeSn.Text)
            ' S7 lies outside its rule's range S1..S5.
            Assert.Equal(1, Answering(AddressOf frm.BtnCommit.PerformClick))

            ' Single() also proves that S1 was saved exactly once.
            Dim row As DataRow = Rows("TestLog_0001_0001", "S1").Cast(Of DataRow).Single()
            ' Line Q1's ID 1, order 101 from S1's rule, and TestResult stored as 1, the number of
            ' TestResultEnum.Pass.
            Assert.Equal({"1", "101", "1"}, {row("ProductionLineID"), row("OrderID"), row("TestResult")}.Select(AddressOf Convert.ToString))
            Assert.Empty(Rows("TestLog_0001_0001", "S7"))
            ' SQLite integers come back through the DataTable as Int64, hence 4L rather than 4.
            Assert.Equal(4L, Sql("select Status from customer_orders where OrderID = 101").Rows(0)(0))
            ' The photo's remote path is the only custom record, stored in ToStringDictionary's
            ' name=value form.
            Dim remotePath As String = CStr(row("CustomRecord")).Replace("ImagePath=", "")
            ' The path holds line Q1, the project and station numbers 0001, then a 14-digit
            ' timestamp.
            Assert.Matches("^/uts_belnerio/Image/Q1/0001/0001_\d{14}\.jpg$", remotePath)
            Dim photo As String = Path.GetTempFileName()
            ' GetTempFileName creates the file. Deleting it leaves a free path, so whatever is
            ' there after the download came from the server.
            File.Delete(photo)
            Call New FtpService("127.0.0.1", 2121, "uts", "uts").DownloadFile(remotePath, photo)
            ' The uploaded photo must match, byte for byte, the copy kept under the Img folder
            ' beside the application with the same file name.
            Assert.Equal(File.ReadAllBytes(Path.Combine(Application.StartupPath, "Img", Path.GetFileName(remotePath))), File.ReadAllBytes(photo))

            ' Three commits: S2 and S7 are invalid and S1 is valid and passed, so Sum 3, Invalid
            ' 2, Valid 1, and yield 1 of 1 valid, 100.00%.
            Assert.Equal({"Sum:0003", "Invalid:0002", "Valid:0001", "Pass:0001", "Yield:100.00%"},
                         {frm.TsLblCheckSum.Text, frm.TssLblInvalidCount.Text, frm.TssLblValidCount.Text, frm.TssLblPassCount.Text, frm.TssLblYield.Text})
            Assert.Equal("S7 录入失败", frm.LblResult.Text)
            ' Lines(0) holds the newest record, so S1's line is read from the top.
            Assert.Matches("^0001 \d{4}_\d\d:\d\d:\d\d 01-01 000101       S1 Pass$", frm.RtxRecord.Lines(0))
            frm.Close()
        End Using
    End Sub

    <Fact>
    Sub FramesAreShownOnTheFormsThreadAndTheOldOnesReleased()
        Dim video As String = Path.Combine(Path.GetTempPath(), "frames.avi")
        ' Nine 16x16 frames with gray levels 25, 50 ... 225, so each frame differs from the last.
        Using writer As New VideoWriter(video, VideoCaptureAPIs.OPENCV_MJPEG, FourCC.MJPG, 20, New OpenCvSharp.Size(16, 16))
            For i As Integer = 1 To 9
                writer.Write(New Mat(16, 16, MatType.CV_8UC3, Scalar.All(i * 25)))
            Next
        End Using
        ' With this static switch on, touching the picture box from a worker thread throws. It is
        ' reset in Finally because every later test shares it.
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Using frm As New FrmMain
                ' _camera is replaced before Show, so the frames come from this file.
                Field("_camera").SetValue(frm, New VideoCapture(video))
                Answering(AddressOf frm.Show)
                Dim firstShown As Image = Nothing, firstKept As Bitmap = Nothing
                Dim until As Date = Now.AddSeconds(10)
                ' Waits up to 10 seconds, first for a frame to appear and then for _lastImg to
                ' move on to a newer bitmap.
                Do While Now < until AndAlso (firstKept Is Nothing OrElse firstKept Is Field("_lastImg").GetValue(frm))
                    ' Pumps this thread's messages so frame updates posted to the form can run.
                    Application.DoEvents()
                    If firstKept Is Nothing AndAlso frm.PicProduct.BackgroundImage IsNot Nothing Then
                        firstShown = frm.PicProduct.BackgroundImage
                        firstKept = CType(Field("_lastImg").GetValue(frm), Bitmap)
                    End If
                Loop
                Assert.NotNull(firstKept)
                Assert.NotSame(firstKept, Field("_lastImg").GetValue(frm))
                ' A disposed GDI+ Bitmap throws ArgumentException on Width. These checks show that
                ' both the replaced kept frame and the replaced shown image were disposed.
                Assert.Throws(Of ArgumentException)(Function() firstKept.Width)
                Assert.NotSame(firstShown, frm.PicProduct.BackgroundImage)
                Assert.Throws(Of ArgumentException)(Function() firstShown.Width)
            End Using
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Sub RecordLogRollsOverEvery255Lines()
        Using frm As New FrmMain
            Dim logFolder As String = Path.Combine(Application.StartupPath, "Log")
            Dim before As Integer = If(Directory.Exists(logFolder), Directory.GetFiles(logFolder).Length, 0)
            Dim append As MethodInfo = GetType(FrmMain).GetMethod("AppendRecord", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' After 255 records one new Log_*.txt file holds them and numbering restarts, so the
            ' 256th record shows as 0001 in the box.
            For i As Integer = 1 To 256
                append.Invoke(frm, {True, 1, 1, 101, $"S{i}", "Pass"})
            Next
            ' The newest log file is picked by write time, since earlier runs may have left older
            ' files in the folder.
            Dim newest As String = New DirectoryInfo(logFolder).GetFiles("Log_*.txt").OrderBy(Function(f) f.LastWriteTime).Last().FullName
            Assert.Equal(before + 1, Directory.GetFiles(logFolder).Length)
            Assert.Equal(255, File.ReadAllLines(newest).Count(Function(l) l.EndsWith(" Pass")))
            Assert.StartsWith("0001 ", frm.RtxRecord.Lines(0))
            Assert.EndsWith("S256 Pass", frm.RtxRecord.Lines(0))
        End Using
    End Sub

    <Fact>
    Sub CachedRuleIsUsedUntilItNoLongerMatches()
        Using app As UtsAppForm = SignedIn()
            app.LoadStation("BLV-12", "A2")
            Commit(app, "S2")
            Dim rule = app.SnRule
            Commit(app, "S3")
            ' S3 has the cached rule's form (same length, prefix "S"), so no new rule object is
            ' made.
            Assert.Same(rule, app.SnRule)
            ' OrderID is compared as the text '102' because the test-log table creates every
            ' column but TestResult as text.
            Assert.Equal(2, Sql("select * from TestLog_0001_0002 where OrderID = '102' and DUT_SN in ('S2', 'S3')").Rows.Count)
            ' ArtworkOrder 0 leaves the order's status alone.
            Assert.Equal(0L, Sql("select Status from customer_orders where OrderID = 102").Rows(0)(0))

            app.LoadStation("KX-7", "B1")
            Commit(app, "S4")
            ' KX-7's B1 is another project and station, so the cached rule no longer matches and a
            ' new one is looked up. That rule's order is 201.
            Assert.NotSame(rule, app.SnRule)
            Assert.Equal("201", Rows("TestLog_0002_0003", "S4")(0)("OrderID"))
        End Using
    End Sub

    <Fact>
    Sub SerialOutsideTheRangeIsNotSaved()
        Using app As UtsAppForm = SignedIn()
            app.LoadStation("BLV-12", "A2")
            ' First from the database, then from the cached rule.
            Assert.Contains("[S1,S5]", Assert.ThrowsAny(Of Exception)(Sub() Commit(app, "S9")).Message)
            Commit(app, "S5")
            Assert.Contains("[S1,S5]", Assert.ThrowsAny(Of Exception)(Sub() Commit(app, "S0")).Message)
            Assert.Empty(Sql("select * from TestLog_0001_0002 where DUT_SN in ('S9', 'S0')").Rows)
        End Using
    End Sub

    <Fact>
    Sub FillOrderSkipsNoOrderAndRefusesAnUnknownOne()
        ' Three rules for project 2, station 3: one with no order (-1), one for order 999 that
        ' neither order table holds, and one for 998, which the next statement adds only as a
        ' customer order.
        Sql("insert into sn_rules values (2, 3, -1, 'R100', 'R199'), (2, 3, 999, 'U100', 'U199'), (2, 3, 998, 'I100', 'I199')")
        Sql("insert into customer_orders values (998, 'Initech', 0)")
        Using app As UtsAppForm = SignedIn()
            app.LoadStation("KX-7", "B1")
            Commit(app, "R150")
            ' A rule without an order is still saved, with its -1 written as text.
            Assert.Equal("-1", Rows("TestLog_0002_0003", "R150")(0)("OrderID"))
            Assert.Contains("[999]的客户订单", Assert.ThrowsAny(Of Exception)(Sub() Commit(app, "U150")).Message)
            Assert.Contains("[998]的内部订单", Assert.ThrowsAny(Of Exception)(Sub() Commit(app, "I150")).Message)
            ' Neither refused serial gets a row.
            Assert.Empty(Sql("select * from TestLog_0002_0003 where DUT_SN in ('U150', 'I150')").Rows)
        End Using
    End Sub

    <Fact>
    Sub StatisticsCountsYieldOverValidChecksOnly()
        Using frm As New FrmMain
            Dim statistics As New Statistics
            ' FrmMain, as the observer, has its status labels updated on each count.
            statistics.AddStatisticsObserver(frm)
            statistics.AddPassCount()
            statistics.AddPassCount()
            statistics.AddPassCount()
            statistics.AddFailCount()
            statistics.AddInvalidCount()
            ' Five checks: three passes, one fail and one invalid, so Valid 4 and yield 3 of 4,
            ' 75.00%.
            Assert.Equal({"Sum:0005", "Invalid:0001", "Valid:0004", "Pass:0003", "Fail:0001", "Yield:75.00%"},
                         {frm.TsLblCheckSum.Text, frm.TssLblInvalidCount.Text, frm.TssLblValidCount.Text, frm.TssLblPassCount.Text, frm.TssLblFailCount.Text, frm.TssLblYield.Text})
            Assert.Equal(Color.Orange, frm.TssLblYield.ForeColor)
        End Using
    End Sub

    <Fact>
    Sub FtpServiceUploadsAndDownloads()
        Dim ftp As New FtpService("127.0.0.1", 2121, "uts", "uts")
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, "photo")
        ftp.UploadFile("/tests/new/photo.txt", local)
        ' The local copy is deleted before the download, so the text read back can only come from
        ' the server.
        File.Delete(local)
        ftp.DownloadFile("/tests/new/photo.txt", local)
        Assert.Equal("photo", File.ReadAllText(local))
    End Sub
End Class
