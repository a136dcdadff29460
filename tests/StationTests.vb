''' <summary>
''' Check station loading through a counting observer. A known product and station create a
''' per-station log table, set the test plan and the register's station name, and notify observers
''' once. Unknown or blank names leave the loaded station as it was.
''' </summary>
Public Class StationTests
    Private Class Observer
        Implements IProcessStation
        ''' <summary>
        ''' The number of StationChanged calls received so far.
        ''' </summary>
        Public Count As Integer

        Public Sub StationChanged() Implements IProcessStation.StationChanged
            Count += 1
        End Sub
    End Class

    <Fact>
    Sub LoadStationCreatesItsTableAndTellsTheObservers()
        Using app As UtsAppForm = SignedIn()
            Dim observer As New Observer
            app.AddStationObserver(observer)
            app.LoadStation("BLV-12", "A1")
            Assert.Equal(1, observer.Count)
            Assert.Equal("TestLog_0001_0001", app.TestLogTableName)
            ' The sqlite_master lookup confirms the table exists, with the name bound as @p0.
            Assert.Equal(1, Sql("select * from sqlite_master where name = @p0", app.TestLogTableName).Rows.Count)
            ' The plan path is built as Packets/product_station.pkt.
            Assert.Equal("Packets/BLV-12_A1.pkt", app.TestResult.TestPlan)
            Assert.Equal("A1", app.Register.StationName)
        End Using
    End Sub

    <Fact>
    Sub UnknownOrBlankNamesKeepTheStation()
        Using app As UtsAppForm = SignedIn()
            Dim observer As New Observer
            app.AddStationObserver(observer)
            ' A2 is loaded first, so each rejected load can be compared with a known station
            ' object.
            app.LoadStation("BLV-12", "A2")
            Dim station = app.ProcessStation
            app.LoadStation("BLV-12", "Z9")
            app.LoadStation("", "A1")
            app.LoadStation("BLV-12", " ")
            Assert.Same(station, app.ProcessStation)
            ' One notification means only the A2 load reached the observers.
            Assert.Equal(1, observer.Count)
            Assert.Equal("", app.TestResult.TestPlan)
        End Using
    End Sub
End Class
