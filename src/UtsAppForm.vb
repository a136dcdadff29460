' Holds one test application's session: the logged-in user, production lines, service
' registration, the current process station and the test result being filled. Initialize runs
' login, line loading, registration and result setup in that order. LoadStation or ChangeStation
' must follow before CommitTestResult, because a commit needs the station and a station change
' needs the register. Registration starts two thread-pool loops, a heartbeat and a log flush,
' which share _disposedValue with Dispose as their stop flag. Each commit resolves the serial
' number to an order, loads its orders and saves the record into the station's log table.
Imports UTS_Core.UTSModule

Public Class UtsAppForm
    Implements IDisposable

    Private _serviceIndex As Integer
    Private _appName As String
    Private _appVersion As String
    ''' <summary>
    ''' Set by StationChanged to the per-project, per-station log table; empty until a station is
    ''' chosen.
    ''' </summary>
    Private _testLogTableName As String = String.Empty
    Private _userInfo As Login.UserInfo
    Private _license As License.License
    Private _processStation As Station.ProcessStation

    ReadOnly _productionLines As Production.ProductionLines
    ReadOnly _testResult As Test.TestResult

    ''' <summary>
    ''' The serial rule and the two orders are caches kept across commits. The database is queried
    ''' again only when a new serial falls outside the cached rule or the order ID changes.
    ''' </summary>
    Private _snRule As New Production.SnRule
    Private _customerOrder As New Production.CustomerOrder
    Private _internalOrder As New Production.InternalOrder


    Private _register As Service.AppRegister

    ''' <summary>
    ''' Written by Dispose and polled by both background loops as their exit condition.
    ''' </summary>
    Private _disposedValue As Boolean = False
    Private ReadOnly _observerList As New List(Of IProcessStation)

    Public Sub New()
        _testResult = New Test.TestResult
        _productionLines = New Production.ProductionLines()
    End Sub

    Public Sub AddStationObserver(observer As IProcessStation)
        _observerList.Add(observer)
    End Sub

    Public Sub RemoveStationObserver(observer As IProcessStation)
        _observerList.Remove(observer)
    End Sub

    Public Sub ClearStationObserver()
        _observerList.Clear()
    End Sub

    ''' <summary>
    ''' 当前登录账号信息
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Account As Login.UserInfo
        Get
            Return _userInfo
        End Get
    End Property

    ''' <summary>
    ''' 当前登录账号其使用ＵＴＳ的工作路线．
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property License As License.License
        Get
            Return _license
        End Get
    End Property

    ''' <summary>
    ''' ＵＴＳ可选生产线
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ProductionLines As Production.ProductionLines
        Get
            Return _productionLines
        End Get
    End Property

    ''' <summary>
    ''' 根据生产线名称获取生产线信息．
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Function ProductionLine(ByVal name As String) As Production.ProductionLine
        Return _productionLines(name)
    End Function

    Public Sub UpdateProductionLines()
        ' Reloads into the same instance that the ProductionLines property returns.
        _productionLines.LoadProductionLines()
    End Sub


    ''' <summary>
    ''' ＵＴＳ测试结果信息
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property TestResult As Test.TestResult
        Get
            Return _testResult
        End Get
    End Property

    Public ReadOnly Property ProcessStation() As Station.ProcessStation
        Get
            Return _processStation
        End Get
    End Property

    Public ReadOnly Property SnRule As Production.SnRule
        Get
            Return _snRule
        End Get
    End Property

    Public ReadOnly Property Register As Service.AppRegister
        Get
            Return _register
        End Get
    End Property

    Public ReadOnly Property TestLogTableName As String
        Get
            Return _testLogTableName
        End Get
    End Property

    ''' <summary>
    ''' 完成UtsAppForm的基本操作初始化
    ''' </summary>
    Public Sub Initialize()
        ''显示登录窗口
        ShowLoginForm()

        '更新生产线列表
        UpdateProductionLines()

        ''注册服务
        RegisterApp()

        '初始化测试结果信息
        InitializeTestResult()
    End Sub

    Private Sub ShowLoginForm()
        ' With the login form turned off, account and license stay Nothing, and later station
        ' dialogs receive Nothing as the user.
        If Login.LoginParams.IsShowLoginForm Then
            Using form As New Login.LoginForm
                If form.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    _userInfo = form.UserLoginInfo
                    _license = form.UserLicense
                Else
                    ' Cancelling aborts Initialize before lines are loaded or the app is
                    ' registered.
                    Throw New Exception("User Quit!")
                End If
            End Using
        End If
    End Sub

    Private Sub RegisterApp()
        _serviceIndex = UtsRegistry.DataServiceIndex()
        _appName = System.Windows.Forms.Application.ProductName
        _appVersion = System.Windows.Forms.Application.ProductVersion
        ' Both tables are created before the register is built and the loops start.
        Service.AppRegister.CreateAppListTable()
        Service.AppRegister.CreateAppLogTable()

        _register = New Service.AppRegister(_serviceIndex, _appName, _appVersion)
        ' The register exists before the loops are queued; each loop runs on a pool thread until
        ' Dispose sets the flag.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf UpdateAppAliveTime)

        Threading.ThreadPool.QueueUserWorkItem(AddressOf SaveServiceLog)
    End Sub

    ''' <summary>
    ''' Needs ShowLoginForm and RegisterApp to have run first for the user, service index and app
    ''' name. With no account the user is left unset.
    ''' </summary>
    Private Sub InitializeTestResult()
        If Account IsNot Nothing Then _testResult.UserID = Account.UserId
        _testResult.ServiceID = _serviceIndex
        _testResult.AppName = _appName
    End Sub

    ''' <summary>
    ''' Returns True with OrderID set once a serial rule matches this project, station and serial. A
    ''' matching rule whose range excludes the serial throws. A rule found but rejected by
    ''' CheckOrder returns False. When no rule is found, the user is asked and may continue without
    ''' an order or stop. A station must be loaded, since the project index and station ID come from
    ''' it.
    ''' </summary>
    Private Function FillTestResultOrderID() As Boolean

        Dim pidx As Integer = _processStation.ParentProject.Index
        Dim sid As Integer = _processStation.StationID
        Dim snString As String = _testResult.DUT_SN

        ' The cached rule is tried first, avoiding a database lookup for consecutive serials of
        ' the same rule.
        If _snRule.IsInitialized Then
            If _snRule.CheckOrder(pidx, sid, snString) Then
                If _snRule.CheckSn(snString) Then
                    _testResult.OrderID = _snRule.OrderID
                    Return True
                Else
                    Throw New Exception(String.Format("序号 {0} 需要不在范围[{1},{2}]中,请重新录入。", snString, _snRule.SnStart, _snRule.SnEnd))
                End If
            End If
        End If

        ' The lookup result replaces the cache whether or not it matched, so an unmatched rule
        ' makes the next call search again.
        _snRule = DbConnect.DbConnector.SearchSnRulesByBarcodeSn(pidx, sid, snString)
        If _snRule.IsInitialized() Then
            If _snRule.CheckOrder(pidx, sid, snString) Then
                If _snRule.CheckSn(snString) Then
                    _testResult.OrderID = _snRule.OrderID
                    Return True
                Else
                    Throw New Exception(String.Format("序号 {0} 需要不在范围[{1},{2}]中,请重新录入。", snString, _snRule.SnStart, _snRule.SnEnd))
                End If
            End If
        ElseIf MsgBox(String.Format("未查询到序号[{0}]的匹配订单号，点击继续无订单号录入,点击结束录入", snString), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' Takes whatever OrderID the unmatched rule carries; FillOrder loads orders only when
            ' that value differs from -1.
            _testResult.OrderID = _snRule.OrderID
            Return True
        Else
            Return False
        End If

        ' Reached only when a rule was found but CheckOrder rejected it.
        Return False
    End Function

    ''' <summary>
    ''' Loads the customer and internal orders for orderID, reusing each cached one when its ID
    ''' already matches; -1 means no order and skips everything. Example: two commits with OrderID
    ''' 12 query the database only on the first. Throws as soon as either lookup yields an
    ''' uninitialized order.
    ''' </summary>
    Private Sub FillOrder(ByVal orderID As Integer)
        If orderID <> -1 Then
            If _customerOrder.IsInitialized Then
                If _customerOrder.OrderID <> orderID Then
                    _customerOrder = DbConnect.DbConnector.SearchCustomerOrder(orderID)
                End If
            Else
                _customerOrder = DbConnect.DbConnector.SearchCustomerOrder(orderID)
            End If

            If Not _customerOrder.IsInitialized() Then
                Throw New Exception(String.Format("未能成功查询到匹配的订单号[{0}]的客户订单信息", orderID))
            End If

            If _internalOrder.IsInitialized Then
                If _internalOrder.OrderID <> orderID Then
                    _internalOrder = DbConnect.DbConnector.SearchInternalOrder(orderID)
                End If
            Else
                _internalOrder = DbConnect.DbConnector.SearchInternalOrder(orderID)
            End If

            If Not _internalOrder.IsInitialized() Then
                Throw New Exception(String.Format("未能成功查询到匹配的订单号[{0}]的内部订单信息", orderID))
            End If


        End If
    End Sub

    ''' <summary>
    ''' 对测试结果信息的常规初始化．包含序号，订单号，客户订单信息，内部订单信息．
    ''' </summary>
    Public Sub CommitTestResult()
        ' Order resolution runs first, so a serial without an accepted order never reaches the log
        ' table.
        If Not FillTestResultOrderID() Then
            Throw New Exception(String.Format("序号 {0} 未成功搜索到指定的订单", _testResult.DUT_SN))
        End If

        FillOrder(_testResult.OrderID)

        ' The record is saved before the order status changes; if that update fails, the saved
        ' record stays.
        DbConnect.DbConnector.SaveTestRecord(_testLogTableName, _testResult.ToStringDictionary)

        If _processStation.ArtworkOrder = 1 Then
            DbConnect.DbConnector.UpdateOrderStatus(_testResult.OrderID, 4) '更新订单状态为"测试中"
        End If

    End Sub

    Public Sub LoadStation(ByVal projectName As String, ByVal stationName As String)
        ' A blank project or station name leaves the current station in place and notifies no one.
        If String.IsNullOrWhiteSpace(projectName) Or String.IsNullOrWhiteSpace(stationName) Then
            Exit Sub
        End If
        Using ff As New Station.DlgLoadStation
            ff.UserInfo = Account
            ' Resolves the station without showing the dialog; on failure nothing changes.
            If ff.InitProjectStationWithoutShow(projectName, stationName) Then
                _processStation = ff.ProcessStation
                ' A packet with no file name is created fresh; otherwise it is loaded from its
                ' file.
                If String.IsNullOrEmpty(ProcessStation.Packet.FileName) Then
                    ProcessStation.Packet.CreatePacket()
                Else
                    ProcessStation.Packet.LoadPacket()
                End If

                StationChanged(ProcessStation)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' 路线选择．对应生产线其具有的制程可能存在多个，这里需要由使用者选择进行哪个制程的测试工作．
    ''' </summary>
    Public Sub ChangeStation()
        Using ff As New Station.DlgLoadStation
            ff.UserInfo = Account
            ' The first time, the dialog opens with nothing chosen; later it opens on the current
            ' project and station.
            If _processStation Is Nothing Then
                If ff.ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                End If
            Else
                If ff.ShowDialog(_processStation.ParentProject.Name, _processStation.Name) <> DialogResult.OK Then
                    Exit Sub
                End If
            End If

            _processStation = ff.ProcessStation
            If String.IsNullOrEmpty(ProcessStation.Packet.FileName) Then
                ProcessStation.Packet.CreatePacket()
            Else
                ProcessStation.Packet.LoadPacket()
            End If

            StationChanged(ProcessStation)
        End Using

    End Sub

    ''' <summary>
    ''' Requires RegisterApp to have run, since it writes to the register. Creates the station's log
    ''' table locally, copies the packet's test plan into the result and the register, then logs the
    ''' change. Observers are notified last so they see the updated state; callers pass the same
    ''' object held in _processStation.
    ''' </summary>
    Private Sub StationChanged(ByVal station As Station.ProcessStation)
        '创建测试日志存储表
        _testLogTableName = DbTableModel.Customer.TestLogTable.TableName(station.ParentProject.Index, ProcessStation.StationID)
        DbConnect.DbConnector.UtsCreateTestLogTableToLocal(_testLogTableName)

        _testResult.TestPlan = _processStation.Packet.FileName

        _register.ProjectName = _processStation.ParentProject.Name
        _register.StationName = _processStation.Name
        _register.TestPlan = _processStation.Packet.FileName
        _register.AppendDebugLog(String.Format("Station Changed,PN:{0},SN:{1}.", station.ParentProject.Name, station.Name))
        For Each observer As IProcessStation In _observerList
            observer.StationChanged()
        Next
    End Sub

    Private Sub UpdateAppAliveTime(ByVal state As Object)
        ' 600,000 ms, so the heartbeat fires every ten minutes.
        Dim tim As Integer = 60 * 1000 * 10
        ' The flag is checked only between sleeps, so after Dispose this thread may wait up to ten
        ' minutes before ending.
        While Not _disposedValue
            Try
                ' Failures are written to the console and the loop keeps going.
                _register.UpdateAliveTime()
            Catch ex As Exception
                Console.WriteLine(String.Format("UpdateAppAliveTime Error:{0}", ex.Message))
            End Try

            Threading.Thread.Sleep(tim)
        End While
    End Sub

    Private Sub SaveServiceLog(ByVal state As Object)
        ' The log queue is flushed every minute.
        Dim tim As Integer = 60 * 1000
        While Not _disposedValue
            SaveServiceLogQueueToDb()
            Threading.Thread.Sleep(tim)
        End While
    End Sub


    Private Sub SaveServiceLogQueueToDb()
        Try
            ' Guards against Dispose running before RegisterApp created the register.
            If _register IsNot Nothing Then
                _register.SaveLogQueueToDb()
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("SaveServiceLog Error:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Sets the flag before the final flush so the loops stop on their next check; later calls do
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            Me._disposedValue = True
            SaveServiceLogQueueToDb()
        End If
    End Sub

    ' Code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
